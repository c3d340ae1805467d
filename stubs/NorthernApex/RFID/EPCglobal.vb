' Stand-in for the maker's NorthernApex.RFID.EPCglobal types (EPCMemory and the Class-1 Gen-2 air
' interface types in C1G2), written from the calls in src/ (not the maker's code).
Imports NorthernApex.RFID.EPCglobal.TDS

Namespace NorthernApex.RFID.EPCglobal

    ''' <summary>
    ''' A tag's EPC memory bank, of which the EPC itself (MemBankData) is used. Any EPCEncoding
    ''' converts to the EPCMemory holding it.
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
        End Enum

        Public Enum Target As Byte
            A = 0
        End Enum

        Public Enum MemoryBank As Byte
            Reserved = 0
        End Enum

        ''' <summary>
        ''' A tag: its EPC, the words read from a memory bank (TagData: empty, as the reader stand-in
        ''' reads none), the antenna that saw it and the signal strength.
        ''' </summary>
        Public Class RFIDTag
            Public Property EPCData As EPCEncoding
            Public Property Antenna As Integer
            Public Property RSSI As SByte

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

            Public ReadOnly Property TagData As UInt16() = New UInt16() {}
        End Class
    End Class

End Namespace
