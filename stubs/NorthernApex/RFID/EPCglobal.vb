' Stand-in for the maker's NorthernApex.RFID.EPCglobal types (EPCMemory and the Class-1 Gen-2 air
' interface types in C1G2), written from the calls in src/ (not the maker's code).
Imports NorthernApex.RFID.EPCglobal.TDS

Namespace NorthernApex.RFID.EPCglobal

    ''' <summary>
    ''' A tag's EPC memory bank: stored CRC, protocol control (PC) word and the EPC itself
    ''' (MemBankData). Any EPCEncoding converts to the EPCMemory holding it.
    ''' </summary>
    Public Class EPCMemory
        Private ReadOnly mData As EPCEncoding

        Public Sub New(epc As EPCEncoding)
            If epc Is Nothing Then Throw New ArgumentNullException(NameOf(epc))
            mData = epc
        End Sub

        Public ReadOnly Property MemBankData As EPCEncoding
            Get
                Return mData
            End Get
        End Property

        Public Shared Widening Operator CType(epc As EPCEncoding) As EPCMemory
            If epc Is Nothing Then Return Nothing
            Return New EPCMemory(epc)
        End Operator

        ''' <summary>
        ''' The PC word: EPC length in words in its top five bits.
        ''' </summary>
        Friend ReadOnly Property PC As UInt16
            Get
                Return CUShort((mData.WordCount And &H1F) << 11)
            End Get
        End Property

        ''' <summary>
        ''' The bank as a tag holds it: word 0 the CRC-16 over PC and EPC, word 1 the PC, then the
        ''' EPC words.
        ''' </summary>
        Friend Function BankWords() As UInt16()
            Dim epc As UInt16() = mData.AsWords()
            Dim words(epc.Length + 1) As UInt16
            words(1) = PC
            Array.Copy(epc, 0, words, 2, epc.Length)
            words(0) = Crc16(words, 1)
            Return words
        End Function

        ' CRC-16/CCITT as Gen2 uses it: preset FFFF, polynomial 1021, result inverted.
        Private Shared Function Crc16(words As UInt16(), first As Integer) As UInt16
            Dim crc As Integer = &HFFFF
            For i As Integer = first To words.Length - 1
                For Each b As Integer In {words(i) >> 8, words(i) And &HFF}
                    crc = crc Xor (b << 8)
                    For k As Integer = 1 To 8
                        crc = If((crc And &H8000) <> 0, (crc << 1) Xor &H1021, crc << 1) And &HFFFF
                    Next
                Next
            Next
            Return CUShort((Not crc) And &HFFFF)
        End Function
    End Class

    ''' <summary>
    ''' EPCglobal Class-1 Generation-2 air interface: sessions, inventory targets, memory banks and
    ''' the tag as a reader reports it.
    ''' </summary>
    Public NotInheritable Class C1G2
        Private Sub New()
        End Sub

        Public Enum Session As Byte
            S0 = 0
            S1 = 1
            S2 = 2
            S3 = 3
        End Enum

        Public Enum Target As Byte
            A = 0
            B = 1
            AB = 2
            BA = 3
        End Enum

        Public Enum MemoryBank As Byte
            Reserved = 0
            EPC = 1
            TID = 2
            User = 3
        End Enum

        ''' <summary>
        ''' A tag: its EPC, the words read from the requested memory bank (TagData, empty when none
        ''' were asked for), the antenna that saw it and the signal strength. A tag placed in the
        ''' reader stand-in's field (ThingMagic.MercuryComm.Field) also carries its TID memory.
        ''' </summary>
        Public Class RFIDTag
            Private mTagData As UInt16() = New UInt16() {}

            Public Property EPCData As EPCEncoding
            Public Property Antenna As Integer
            Public Property RSSI As SByte

            ''' <summary>
            ''' The tag's TID memory bank (used by the reader stand-in's field); Nothing for none.
            ''' </summary>
            Public Property TID As UInt16()

            Public Sub New()
            End Sub

            Public Sub New(epc As EPCEncoding, Optional antenna As Integer = 1, Optional rssi As SByte = -50)
                Me.EPCData = epc
                Me.Antenna = antenna
                Me.RSSI = rssi
            End Sub

            ''' <summary>
            ''' The EPC's AsHexString; Nothing when there is no EPC.
            ''' </summary>
            Public ReadOnly Property EPCString As String
                Get
                    Return If(EPCData Is Nothing, Nothing, EPCData.AsHexString())
                End Get
            End Property

            Public Property TagData As UInt16()
                Get
                    Return mTagData
                End Get
                Set(value As UInt16())
                    mTagData = If(value, New UInt16() {})
                End Set
            End Property

            Public Overrides Function ToString() As String
                Return String.Format("RFIDTag[{0}, ant {1}, rssi {2}]", If(EPCString, "no EPC"), Antenna, RSSI)
            End Function
        End Class
    End Class

End Namespace
