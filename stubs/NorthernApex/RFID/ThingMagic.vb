' Stand-in for the maker's NorthernApex.RFID.ThingMagic driver of the ThingMagic Mercury reader
' module, written from the calls in src/ (not the maker's code). No radio is driven: the reader
' works on an in-memory field of tags (MercuryComm.Field) that inventories read and writes change.
Imports NorthernApex.Banjo
Imports NorthernApex.RFID.EPCglobal
Imports NorthernApex.RFID.EPCglobal.TDS

Namespace NorthernApex.RFID.ThingMagic

    Public Enum Antennas
        Antenna1 = 1
        Antenna2 = 2
    End Enum

    ''' <summary>
    ''' The antennas an inventory uses; All (0) means every antenna.
    ''' </summary>
    Public Enum AntennaSelection
        All = 0
        Antenna1 = 1
        Antenna2 = 2
    End Enum

    Public Enum RegionCodes
        Unspecified = 0
    End Enum

    Public Enum ReaderConfigCode
        UniqueByAntenna = 0
    End Enum

    Public Enum ProtocolValue
        None = 0
    End Enum

    <Flags>
    Public Enum MetaDataFlags
        None = 0
    End Enum

    ''' <summary>
    ''' The memory a select filter compares with.
    ''' </summary>
    Public Enum SelectContents
        EPC = 0
    End Enum

    ''' <summary>
    ''' Selects the tags whose memory (Contents), from bit Address on, equals the bits of Data
    ''' (Invert selects the others). The number of bits compared is the one given to the command
    ''' using the filter (GEN2WriteTagData's bit length).
    ''' </summary>
    Public Class SelectFilter
        Public Sub New(contents As SelectContents, invert As Boolean, truncate As Boolean, address As UInt32, length As UInt16, data As Byte())
            Me.Contents = contents
            Me.Invert = invert
            Me.Address = address
            Me.Data = If(data, New Byte() {})
        End Sub

        Public ReadOnly Property Contents As SelectContents
        Public ReadOnly Property Invert As Boolean
        Public ReadOnly Property Address As UInt32
        Public ReadOnly Property Data As Byte()

        Friend Function Selects(tag As C1G2.RFIDTag, bitCount As UInt32) As Boolean
            If bitCount = 0 Then Return True
            Dim memory As UInt16() = If(Contents = SelectContents.EPC, tag.EPCData.AsWords(), New UInt16() {})
            Dim match As Boolean = True
            If CLng(Address) + bitCount > CLng(memory.Length) * 16 OrElse bitCount > CLng(Data.Length) * 8 Then
                match = False
            Else
                For i As Integer = 0 To CInt(bitCount) - 1
                    Dim tagBit As Integer = CInt(EPCBits.GetBits(memory, CInt(Address) + i, 1))
                    Dim filterBit As Integer = (Data(i \ 8) >> (7 - (i Mod 8))) And 1
                    If tagBit <> filterBit Then
                        match = False
                        Exit For
                    End If
                Next
            End If
            Return match Xor Invert
        End Function
    End Class

    Public Class ReaderInformation
        Friend Sub New(hardwareVersion As UInt32, softwareVersion As String)
            Me.HardwareVersion = hardwareVersion
            Me.SoftwareVersion = softwareVersion
        End Sub

        Public ReadOnly Property HardwareVersion As UInt32
        Public ReadOnly Property SoftwareVersion As String
    End Class

    ''' <summary>
    ''' The Mercury reader module. Connect with a non-empty port name connects (at any baud rate);
    ''' a connection by FTDI serial number fails, as no FTDI device is found. While connected the
    ''' configuration calls succeed and the tag calls work on Field; while not, every call returns
    ''' False and sets ErrorCode.
    ''' </summary>
    Public Class MercuryComm

        ''' <summary>ErrorCode values of this stand-in.</summary>
        Public Const ErrorNone As Integer = 0
        Public Const ErrorNotConnected As Integer = 1
        Public Const ErrorNoDevice As Integer = 2
        Public Const ErrorNoTagSelected As Integer = 3
        Public Const ErrorInvalidArgument As Integer = 4

        ''' <summary>Tags that one TagMetaDataGet call hands out at most.</summary>
        Public Const MetaDataBatchSize As Integer = 8

        Private Shared ReadOnly sField As New List(Of C1G2.RFIDTag)

        Private ReadOnly mLock As New Object
        Private mConnected As Boolean
        Private mPortName As String
        Private mBaudRate As Integer
        Private mErrorCode As Integer
        Private ReadOnly mBuffer As New List(Of C1G2.RFIDTag)
        Private mRegion As RegionCodes
        Private ReadOnly mInfo As New ReaderInformation(&H1000000UI, "stand-in")

        ''' <summary>
        ''' The tags in front of the reader, shared by every MercuryComm. Tests fill it; lock it
        ''' (SyncLock MercuryComm.Field) while a reader thread may be running.
        ''' </summary>
        Public Shared ReadOnly Property Field As List(Of C1G2.RFIDTag)
            Get
                Return sField
            End Get
        End Property

        Protected Sub New()
        End Sub

        Public Shared Function Create() As MercuryComm
            Return New MercuryComm()
        End Function

        ''' <summary>
        ''' Finds the attached ThingMagic USB readers: none here (info Nothing, False).
        ''' </summary>
        Public Shared Function Detect_USB_Devices(vendorProductId As UInt32, ByRef info As Global.NorthernApex.FTDI.FTDI.DeviceInfo) As Boolean
            Dim devices As List(Of Global.NorthernApex.FTDI.FTDI.DeviceInfo) = Nothing
            Dim status As Global.NorthernApex.FTDI.FTDI.StatusCode
            info = Nothing
            If Global.NorthernApex.FTDI.FTDI.ListDevices(devices, status) AndAlso devices IsNot Nothing AndAlso devices.Count > 0 Then
                info = devices(0)
            End If
            Return info IsNot Nothing
        End Function

        Public Function Connect(portName As String, Optional baudRate As Integer = 9600) As Boolean
            SyncLock mLock
                Disconnect()
                If String.IsNullOrEmpty(portName) Then
                    mErrorCode = ErrorNoDevice
                    Return False
                End If
                mPortName = portName
                mBaudRate = baudRate
                mConnected = True
                mErrorCode = ErrorNone
                Return True
            End SyncLock
        End Function

        Public Function Connect(connection As Global.NorthernApex.FTDI.FTDIUSBConnection) As Boolean
            SyncLock mLock
                Disconnect()
                If connection Is Nothing OrElse Not connection.Open() Then
                    mErrorCode = ErrorNoDevice
                    Return False
                End If
                mPortName = connection.SerialNumber
                mBaudRate = connection.BaudRate
                mConnected = True
                mErrorCode = ErrorNone
                Return True
            End SyncLock
        End Function

        Public Sub Disconnect()
            SyncLock mLock
                mConnected = False
                mBuffer.Clear()
            End SyncLock
        End Sub

        Public ReadOnly Property IsAlive As Boolean
            Get
                Return mConnected
            End Get
        End Property

        Public ReadOnly Property ModuleIsConnected As Boolean
            Get
                Return mConnected
            End Get
        End Property

        Public ReadOnly Property ErrorCode As Integer
            Get
                Return mErrorCode
            End Get
        End Property

        Public ReadOnly Property ReaderInfo As ReaderInformation
            Get
                Return mInfo
            End Get
        End Property

        ''' <summary>
        ''' The module's serial number; Nothing while not connected.
        ''' </summary>
        Public ReadOnly Property ModuleSerialNumber As String
            Get
                Return If(mConnected, "MERCURY-STANDIN-0001", Nothing)
            End Get
        End Property

        Public ReadOnly Property MinAntennaPowerDbm As Double
            Get
                Return 5.0
            End Get
        End Property

        Public ReadOnly Property MaxAntennaPowerDbm As Double
            Get
                Return 30.0
            End Get
        End Property

        ' True while connected; sets ErrorCode either way.
        Private Function CheckConnected() As Boolean
            mErrorCode = If(mConnected, ErrorNone, ErrorNotConnected)
            Return mConnected
        End Function

        Public Function RegionGet(ByRef region As RegionCodes) As Boolean
            SyncLock mLock
                If Not CheckConnected() Then Return False
                region = mRegion
                Return True
            End SyncLock
        End Function

        Public Function RegionSet(region As RegionCodes) As Boolean
            SyncLock mLock
                If Not CheckConnected() Then Return False
                mRegion = region
                Return True
            End SyncLock
        End Function

        Public Function ConfigSet(code As ReaderConfigCode, value As Byte) As Boolean
            SyncLock mLock
                Return CheckConnected()
            End SyncLock
        End Function

        ''' <summary>Read power in hundredths of a dBm.</summary>
        Public Function ReadTxPowerSet(power As UInt16) As Boolean
            SyncLock mLock
                Return CheckConnected()
            End SyncLock
        End Function

        ''' <summary>Write power in hundredths of a dBm.</summary>
        Public Function WriteTxPowerSet(power As UInt16) As Boolean
            SyncLock mLock
                Return CheckConnected()
            End SyncLock
        End Function

        Public Function AntennaConfigSet(txAntenna As Antennas, rxAntenna As Antennas) As Boolean
            SyncLock mLock
                Return CheckConnected()
            End SyncLock
        End Function

        Public Function ProtocolSet(protocol As ProtocolValue, parameter As Byte, [option] As Byte, value As Byte) As Boolean
            SyncLock mLock
                Return CheckConnected()
            End SyncLock
        End Function

        ''' <summary>
        ''' Resets the module to this baud rate: the tag buffer is emptied, the link stays up.
        ''' </summary>
        Public Function ModuleReset(baudRate As Integer) As Boolean
            SyncLock mLock
                If Not CheckConnected() Then Return False
                mBaudRate = baudRate
                mBuffer.Clear()
                Return True
            End SyncLock
        End Function

        Public Function ModuleGetTemperature(ByRef degreesC As Byte) As Boolean
            SyncLock mLock
                If Not CheckConnected() Then Return False
                degreesC = 30
                Return True
            End SyncLock
        End Function

        Public Function TagBufferClear() As Boolean
            SyncLock mLock
                mBuffer.Clear()
                Return CheckConnected()
            End SyncLock
        End Function

        ''' <summary>
        ''' Inventories the field on the selected antennas (All: every antenna), up to maxTags tags
        ''' (0: no limit). No memory bank is read (bank, address and wordCount are taken as given), so
        ''' each tag's TagData is empty. The tags found wait in the tag buffer for TagMetaDataGet;
        ''' tagCount is their number (at most 255).
        ''' </summary>
        Public Function GEN2TagInventory(antennas As AntennaSelection, bank As C1G2.MemoryBank, address As UInt32, wordCount As Byte, maxTags As UInt16, ByRef tagCount As Byte) As Boolean
            tagCount = 0
            SyncLock mLock
                If Not CheckConnected() Then Return False
                Dim found As Integer = Inventory(antennas, maxTags)
                tagCount = CByte(Math.Min(found, 255))
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' One inventory on every antenna, EPC only (TagData empty), up to maxTags tags.
        ''' </summary>
        Public Function TagReadSingle(ByRef tagCount As Byte, maxTags As UInt16) As Boolean
            tagCount = 0
            SyncLock mLock
                If Not CheckConnected() Then Return False
                Dim found As Integer = Inventory(AntennaSelection.All, maxTags)
                tagCount = CByte(Math.Min(found, 255))
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' Hands out the next tags of the buffer (at most MetaDataBatchSize) as a new list, and
        ''' removes them from the buffer. Antenna and RSSI are always reported.
        ''' </summary>
        Public Function TagMetaDataGet(flags As MetaDataFlags, ByRef tags As List(Of C1G2.RFIDTag)) As Boolean
            SyncLock mLock
                tags = New List(Of C1G2.RFIDTag)
                If Not CheckConnected() Then Return False
                Dim n As Integer = Math.Min(MetaDataBatchSize, mBuffer.Count)
                tags.AddRange(mBuffer.GetRange(0, n))
                mBuffer.RemoveRange(0, n)
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' count: the tags still in the buffer (0 once all were handed out).
        ''' </summary>
        Public Function MoreTagsAvailable(ByRef count As Integer) As Boolean
            SyncLock mLock
                count = 0
                If Not CheckConnected() Then Return False
                count = mBuffer.Count
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' Writes data as the new EPC of every tag in the field that the filter selects, comparing
        ''' the first bitLength bits (0: every tag is selected). bank and address are taken as the
        ''' EPC's place. True when at least one tag was written; otherwise ErrorCode is
        ''' ErrorNoTagSelected.
        ''' </summary>
        Public Function GEN2WriteTagData(bitLength As UInt32, bank As C1G2.MemoryBank, address As UInt32, filter As SelectFilter, data As UInt16(), timeout As UInt16) As Boolean
            SyncLock mLock
                If Not CheckConnected() Then Return False
                If data Is Nothing OrElse data.Length = 0 Then
                    mErrorCode = ErrorInvalidArgument
                    Return False
                End If
                Dim written As Integer = 0
                SyncLock sField
                    For Each tag As C1G2.RFIDTag In sField
                        If tag Is Nothing OrElse tag.EPCData Is Nothing Then Continue For
                        If filter Is Nothing OrElse filter.Selects(tag, bitLength) Then
                            tag.EPCData = EPCEncoding.FromWords(data)
                            written += 1
                        End If
                    Next
                End SyncLock
                If written = 0 Then mErrorCode = ErrorNoTagSelected
                Return written > 0
            End SyncLock
        End Function

        ' Copies the selected field tags into the buffer; returns how many were added.
        Private Function Inventory(antennas As AntennaSelection, maxTags As UInt16) As Integer
            Dim found As Integer = 0
            SyncLock sField
                For Each tag As C1G2.RFIDTag In sField
                    If maxTags <> 0 AndAlso found >= maxTags Then Exit For
                    If tag Is Nothing OrElse tag.EPCData Is Nothing Then Continue For
                    If antennas <> AntennaSelection.All AndAlso tag.Antenna <> CInt(antennas) Then Continue For
                    mBuffer.Add(New C1G2.RFIDTag(tag.EPCData.Clone(), tag.Antenna, tag.RSSI))
                    found += 1
                Next
            End SyncLock
            Return found
        End Function

    End Class

End Namespace
