' Runs an RFID reader on one background thread from the ThreadManager base, and other threads only
' queue work or set signals. Public methods either enqueue CtrlEvent commands into mCommandQueue
' or set wait handles. ThreadMain first connects when the link is down, then drains the queue,
' then applies pending settings, then waits on stop, queue, write and poll handles. While
' mPollReaderEvent is set, each wake runs an inventory and raises RFIDTagsRead. While
' mWriteTagEvent is set, each wake runs ProcessWriteTag under mWriteTagLock, which tracks tags in
' mWriteTagMgr and reports through TagWriteResponse. A one-shot timer queues ProcessTimeout, so an
' overlong read or write is ended on the same thread that runs it.
Imports App.Holders
Imports NorthernApex
Imports NorthernApex.Banjo
Imports NorthernApex.RFID.EPCglobal
Imports NorthernApex.RFID.EPCglobal.TDS
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.Threading

''' <summary>
''' StopEvent, IsRunning, Start and Stop are used here without being declared in this class, so they
''' come from the ThreadManager base that owns the thread's lifetime.
''' </summary>
Public Class MXeControl
    Inherits ThreadManager

    ''' <summary>
    ''' States passed through StatusChange. SetState raises only on a real change, while several
    ''' methods raise StatusChange directly with values read from resources and leave mCurrentState
    ''' untouched.
    ''' </summary>
    Public Enum CtrlState
        Idle
        Initializing
        ReadingTag
        WritingTag
        Gen2Inventory
        Gen2AutoInventory
        GetReaderStatus
        Gen2WriteEPC
        Stopped
        Faulted
    End Enum

    Protected Const MIN_WAKEUP_INTERVAL_MS = 10000
    Protected Const MAX_WAKEUP_INTERVAL_MS = 60000
    ''' <summary>
    ''' Used as the WaitAny timeout in ThreadMain. Each time that wait runs out, the module
    ''' temperature is queried as a check that the link is still alive.
    ''' </summary>
    Protected Const DEFAULT_WAKEUP_INTERVAL_MS = 60000
    ''' <summary>
    ''' Default for the optional MaxTagsRead of ReadSingleTag and ReadTagsOnAntennas.
    ''' </summary>
    Private Const DEFAULT_TAG_READ_LIMIT As Integer = 500

    Protected mWakeupInterval As Integer
    Protected mMercuryComm As MercuryComm
    ''' <summary>
    ''' Set only after ConfigureReaderForEpcTagReads succeeds in InitializeReader. Id and
    ''' ActivationKey read it.
    ''' </summary>
    Protected mReaderSerialNumber As String         ' This is the Serial Number of the mercury comm, as read.
    ''' <summary>
    ''' ComPort and SerialNumber each clear the other when set. InitializeReader tries the serial
    ''' number first and falls back to the port.
    ''' </summary>
    Protected mComPort As String
    Protected mSerialNumber As String
    ''' <summary>
    ''' Passed as both arguments of AntennaConfigSet in ConfigureReader.
    ''' </summary>
    Protected mAntenna As Antennas
    ''' <summary>
    ''' Filled by ModuleGetTemperature on an idle wake. This class acts only on whether that call
    ''' succeeded.
    ''' </summary>
    Protected mTempDegreesC As Byte
    Protected mUseMultiAntenna As Boolean

    ''' <summary>
    ''' Kept inside the reader's limits by FixTxPower, then scaled by a resource factor and sent as
    ''' a UShort in ConfigureReader.
    ''' </summary>
    Protected mTxPower_dBm As Double
    Protected mGen2StartingQ As Byte
    Protected mGen2Session As C1G2.Session
    Protected mGen2Target As C1G2.Target
    ''' <summary>
    ''' Also sits in ThreadMain's WaitHandles array, so enqueueing a command wakes the waiting
    ''' thread.
    ''' </summary>
    Protected mCommandQueue As Utility.BlockingQueue(Of CtrlEvent)
    ''' <summary>
    ''' Written only by SetState, and used there to suppress repeated StatusChange events for the
    ''' same state.
    ''' </summary>
    Protected mCurrentState As CtrlState
    ''' <summary>
    ''' Set from the WriteTagStart data. HandleTagWriteNewTag compares each newly seen tag with it
    ''' and stores it in the new TagRecord.
    ''' </summary>
    Protected mNewTagToWrite As EPCEncoding
    ''' <summary>
    ''' EPC string of the tag the current write is locked onto. ProcessWriteTag sets it on first
    ''' sight and clears it whenever a write ends, so a different tag seen while it is set ends the
    ''' write with an error.
    ''' </summary>
    Private mActivationKey As String
    ''' <summary>
    ''' TagRecords keyed by EPC string, surviving across passes and writes until ClearWriteTagBuffer
    ''' replaces the manager.
    ''' </summary>
    Protected mWriteTagMgr As WriteTagManager
    ''' <summary>
    ''' Held by the reader thread for a whole ProcessWriteTag pass and by ClearWriteTagBuffer, so
    ''' the records are never replaced mid-pass.
    ''' </summary>
    Protected mWriteTagLock As New Object
    Protected mCurrentTagRec As TagRecord

    Protected mIsIdle As Boolean
    Protected mProcessTimeOutTimer As System.Threading.Timer
    ''' <summary>
    ''' Read only when a start command is processed, so the value set last before the thread reaches
    ''' that command is the one armed.
    ''' </summary>
    Protected mProcessTimeOut_ms As Integer
    ''' <summary>
    ''' Manual reset, so it stays signaled and every loop pass runs another write attempt until a
    ''' stop, timeout or completion resets it.
    ''' </summary>
    Protected mWriteTagEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Manual reset like mWriteTagEvent. Every loop pass runs ReadTagsOnAntennas until ReadTagStop
    ''' or ProcessTimeout resets it.
    ''' </summary>
    Protected mPollReaderEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Auto reset, set once when ReadTagStop is processed. StopReadTagWithWait waits on it.
    ''' </summary>
    Protected mReadTagStopped As System.Threading.AutoResetEvent
    Protected mWriteTagStopped As System.Threading.AutoResetEvent
    ''' <summary>
    ''' Set by the UseMultiAntenna and TxPower setters and by CommitSettings, and reset at the start
    ''' of ConfigureReader.
    ''' </summary>
    Protected mConfigurationChangeEvent As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Default stop waits are ThreadSleep * 6, which is 1500 ms.
    ''' </summary>
    Protected Const ThreadSleep As Integer = 250

    ''' <summary>
    ''' Tried in this ascending order by both connect methods, and the first rate at which the
    ''' reader answers is kept.
    ''' </summary>
    Protected BaudRateList As List(Of Integer)


    ''' <summary>
    ''' These events are raised from code running on the reader thread, so handlers run there and
    ''' hold up polling and command handling until they return.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(IsConnected As Boolean)
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

    ''' <summary>
    ''' The list holds only tags that returned TagData, and it is raised on every read pass even
    ''' when empty.
    ''' </summary>
    Public Delegate Sub RFIDTagsReadDelegate(sender As MXeControl, TagList As List(Of TagActivity))
    Public Event RFIDTagsRead As RFIDTagsReadDelegate

    Public Delegate Sub StatusChangeDelegate(sender As MXeControl, Status As CtrlState)
    Public Event StatusChange As StatusChangeDelegate

    Public Delegate Sub TagWriteResponseDelegate(sender As Object, TagRec As TagRecord)
    Public Event TagWriteResponse As TagWriteResponseDelegate

    ''' <summary>
    ''' Raised when TagWritten or TagWriteFailed commands are processed. Each of those also queues
    ''' WriteTagStop.
    ''' </summary>
    Public Delegate Sub WriteDataResponseDelegate(sender As MXeControl, Status As Boolean, DataWritten As UInt16(), FailedMsg As String)
    Public Event WriteDataResponse As WriteDataResponseDelegate

    Public Delegate Sub RFIDProcessTimeoutDelegate(sender As MXeControl)
    Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate

    Public Delegate Sub ReaderInformationChangeDelegate(sender As MXeControl, ReaderInfo As ReaderInformation, ReaderSerialNumber As String)
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate

    Public Delegate Sub ReaderChipIdChangeDelegate(sender As MXeControl, ChipID As UInt32)
    Public Event ReaderChipIdChange As ReaderChipIdChangeDelegate


    ''' <summary>
    ''' Ids carried through mCommandQueue in CtrlEvent. ProcessCtrlCommand handles them in queue
    ''' order on the reader thread.
    ''' </summary>
    Public Enum CtrlEventId
        ReadTagStart
        ReadTagStop
        ReadTag
        ReadTagWithTID
        TagRead
        WriteTagStart
        WriteTagStop
        TagWritten
        TagWriteFailed
        ProcessTimeout
        GetReaderStatus
    End Enum

    ''' <summary>
    ''' Snapshot of one tag seen in a read pass: its EPC, the antenna it was seen on, its RSSI and
    ''' the optional TID words.
    ''' </summary>
    Public Class TagActivity
        Public Sub New(Tag As EPCEncoding, Ant As Integer, RSSI As SByte)
            EPCTag = Tag.Clone
            Antenna = Ant
            Me.RSSI = RSSI
        End Sub
        Public Sub New(Tag As EPCMemory, Ant As Integer, RSSI As SByte)
            ' Builds the EPCEncoding overload from the memory bank's MemBankData.
            Me.New(Tag.MemBankData, Ant, RSSI)
        End Sub
        Public Sub New(Tag As EPCMemory, Ant As Integer, RSSI As SByte, SerializedTID As List(Of UInt16))
            Me.New(Tag, Ant, RSSI)
            ' A Nothing TID leaves SerializedTID as Nothing, which SerializedTIDString and
            ' ToString treat as having no TID.
            If SerializedTID IsNot Nothing Then
                Me.SerializedTID = New List(Of UInt16)
                Me.SerializedTID.AddRange(SerializedTID)
            End If
        End Sub
        Public Sub New(Tag As EPCMemory, Ant As Integer, RSSI As SByte, SerializedTID As UInt16())
            Me.New(Tag, Ant, RSSI)
            If SerializedTID IsNot Nothing Then
                Me.SerializedTID = New List(Of UInt16)
                Me.SerializedTID.AddRange(SerializedTID)
            End If
        End Sub
        Public EPCTag As EPCEncoding
        Public Antenna As Integer
        Public RSSI As SByte
        Public SerializedTID As List(Of UInt16)

        Public Function SerializedTIDAsBytes() As Byte()
            Dim B As New Utility.ByteWriter
            ' The byte order of the result follows ByteWriter.WriteLowLevel.
            B.WriteLowLevel(SerializedTID)
            Return B.Bytes
        End Function

        Public ReadOnly Property SerializedTIDString As String
            Get
                ' Both a Nothing list and an empty list give Nothing. Otherwise the words are
                ' joined with a single space between them.
                Return If(SerializedTID Is Nothing OrElse SerializedTID.Count = 0, Nothing, SerializedTID.ToArray.AsString(" ", ""))
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim rVal As String = ""
            ' Any exception while formatting falls back to the null text, so logging a TagActivity
            ' does not throw.
            Try
                If EPCTag IsNot Nothing Then
                    rVal = String.Format("TagActivity[{0}, {1}, {2}]", EPCTag.AsHexString, Antenna.ToString, RSSI.ToString)
                    If SerializedTID IsNot Nothing Then
                        rVal &= " with TID " & SerializedTID.ToArray.AsString(" ", "") & StringResources.GetString(15727)
                    End If
                Else
                    rVal = "TagActivity[null]"
                End If
            Catch ex As Exception
                rVal = "TagActivity[null]"
            End Try
            Return rVal
        End Function
    End Class

    Public Class CtrlEvent
        Public EventId As CtrlEventId
        Public Data As Object
        Public Sub New(EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub
        Public Sub New(EventId As CtrlEventId, Data As Object)
            Me.EventId = EventId
            ' The payload is passed through SafeObject before it is stored.
            Me.Data = SafeObject(Data)
        End Sub
        Public Overrides Function ToString() As String
            Dim rVal As String = EventId.ToString
            If Data IsNot Nothing Then
                rVal = rVal & ": " & Data.AsString
            End If
            Return rVal
        End Function
    End Class

    ''' <summary>
    ''' Creates the command queue, the events and the process timeout timer; the reader thread starts
    ''' on Connect or ConnectMoxy, by the serial number or port in the settings unless set otherwise.
    ''' </summary>
    Public Sub New()
        ' Created before the timer, whose callback enqueues into it.
        mCommandQueue = New Utility.BlockingQueue(Of CtrlEvent)
        mWriteTagEvent = New System.Threading.ManualResetEvent(False)
        mPollReaderEvent = New System.Threading.ManualResetEvent(False)
        mReadTagStopped = New System.Threading.AutoResetEvent(False)
        mWriteTagStopped = New System.Threading.AutoResetEvent(False)
        mConfigurationChangeEvent = New System.Threading.ManualResetEvent(False)
        ' A process that runs past its timeout is ended on the reader thread by ProcessTimeout.
        mProcessTimeOutTimer = New System.Threading.Timer(Sub(State) mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ProcessTimeout)), Nothing, System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        BaudRateList = New List(Of Integer) From {9600, 19200, 38400, 57600, 115200, 230400}
        mWriteTagMgr = New WriteTagManager
        mWakeupInterval = DEFAULT_WAKEUP_INTERVAL_MS
        ' Idle until the first start command. InitializeReader sets it again after each successful
        ' connection.
        mIsIdle = True
        ' The reader is found again by the serial number or port stored in the settings.
        mSerialNumber = App.Configuration.ReaderName
        mComPort = App.Configuration.MoxyScreenCOM
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "MXe Control Thread"
        End Get
    End Property

    Public Property ComPort As String
        Get
            Return Me.mComPort
        End Get
        Set(value As String)
            Me.mComPort = value
            Me.mSerialNumber = Nothing
        End Set
    End Property

    Public ReadOnly Property Id As String
        Get
            ' Nothing until the first successful connection.
            Return mReaderSerialNumber
        End Get
    End Property
    Public Property SerialNumber As String
        Get
            Return Me.mSerialNumber
        End Get
        Set(value As String)
            Me.mSerialNumber = value
            mComPort = Nothing
        End Set
    End Property

    Public ReadOnly Property IsConnected As Boolean
        Get
            ' False before the first connection attempt, because mMercuryComm is created only
            ' inside ConnectByComPort or ConnectByUsbSerialNumber.
            If mMercuryComm IsNot Nothing Then
                Return mMercuryComm.IsAlive
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsIdle As Boolean
        Get
            Return Me.mIsIdle
        End Get
    End Property


    Public Property UseMultiAntenna As Boolean
        Get
            Return Me.mUseMultiAntenna
        End Get
        Set(value As Boolean)
            If Me.mUseMultiAntenna <> value Then
                Me.mUseMultiAntenna = value
                Call Me.mConfigurationChangeEvent.Set()
            End If
        End Set
    End Property
    Public Property TxPower As Double
        Get
            Return Me.mTxPower_dBm
        End Get
        Set(value As Double)
            FixTxPower(value)
            If Me.mTxPower_dBm <> value Then
                Me.mTxPower_dBm = value
                Call Me.mConfigurationChangeEvent.Set()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Clamps the ByRef value in place. With limits 5 and 30, 2 becomes 5, 31.5 becomes 30 and 20
    ''' stays as it is. The early exit skips the maximum check once the minimum applied.
    ''' </summary>
    Private Sub FixTxPower(ByRef TxValue As Double)
        If TxValue < Me.MinTxPower_dBm Then
            TxValue = Me.MinTxPower_dBm
            Exit Sub
        End If
        If TxValue > Me.MaxTxPower_dBm Then
            TxValue = Me.MaxTxPower_dBm
        End If
    End Sub
    Public Property Antenna As Antennas
        Get
            Return Me.mAntenna
        End Get
        Set(value As Antennas)
            Me.mAntenna = value
        End Set
    End Property


    Public ReadOnly Property MinTxPower_dBm As Double
        Get
            Return mMercuryComm.MinAntennaPowerDbm
        End Get
    End Property
    Public ReadOnly Property MaxTxPower_dBm As Double
        Get
            Return mMercuryComm.MaxAntennaPowerDbm
        End Get
    End Property
    Public Property Gen2Session As C1G2.Session
        Get
            Return Me.mGen2Session
        End Get
        Set(value As C1G2.Session)
            Me.mGen2Session = value
        End Set
    End Property
    Public Property Gen2Target As C1G2.Target
        Get
            Return Me.mGen2Target
        End Get
        Set(value As C1G2.Target)
            Me.mGen2Target = value
        End Set
    End Property
    Public Property Gen2StartingQ As Byte
        Get
            Return Me.mGen2StartingQ
        End Get
        Set(value As Byte)
            If value >= ResourceReader.ReadInt(6968) AndAlso value <= ResourceReader.ReadInt(6972) Then
                Me.mGen2StartingQ = value
            End If
        End Set
    End Property


    Public ReadOnly Property ActivationKey As String
        Get
            ' Joins the reader's serial number, a fixed text and the port. In VB a Nothing part
            ' joins as empty text.
            Return Me.Id & "MxeControl-Activation" & Me.ComPort
        End Get
    End Property

    Public Sub StartReadWithTID(Timeout_ms As Integer)
        ' The timeout is stored before the command is queued, so the thread sees it when it
        ' handles the command.
        mProcessTimeOut_ms = Timeout_ms
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagWithTID))
    End Sub
    Public Sub StartReadTag(TimeOut_ms As Integer)
        ' On the thread, ReadTagStart configures the reader, sets the poll signal and arms the
        ' timer. Polling then continues until a stop or timeout.
        mProcessTimeOut_ms = TimeOut_ms
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStart))
    End Sub
    ''' <summary>
    ''' Returns True once the thread has processed ReadTagStop and set mReadTagStopped within
    ''' Timeout_ms. On timeout it logs and returns False, and the stop stays queued.
    ''' </summary>
    Public Function StopReadTagWithWait(Optional Timeout_ms As Integer = ThreadSleep * 6) As Boolean
        Dim rVal As Boolean = False
        Call Me.StopReadTag()
        If WaitForEvent(mReadTagStopped, Timeout_ms, ResourceReader.ReadInt(6988) <> 0) Then
            rVal = True
        Else
            LogMessage(CType(ResourceReader.ReadInt(6996), Logger.LogLevel), "Timeout waiting on StopReadTagWithWait")
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' Only queues the stop. Read passes go on until the thread drains the queue on its next loop
    ''' pass.
    ''' </summary>
    Public Sub StopReadTag()
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStop), ResourceReader.ReadInt(7008))
    End Sub

    ''' <summary>
    ''' Forgets the tracked tag and every stored record, so previously seen tags count as new on the
    ''' next write. It waits for a write pass on the reader thread to finish first.
    ''' </summary>
    Public Sub ClearWriteTagBuffer()
        SyncLock mWriteTagLock
            mActivationKey = Nothing
            mWriteTagMgr = New WriteTagManager
        End SyncLock
    End Sub


    ''' <summary>
    ''' NewTag rides in the event data and becomes mNewTagToWrite on the reader thread.
    ''' mCurrentTagRec is cleared at the same point.
    ''' </summary>
    Public Sub StartWriteTag(TimeOut_ms As Integer, NewTag As EPCEncoding)
        mProcessTimeOut_ms = TimeOut_ms
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStart, NewTag))

    End Sub
    ''' <summary>
    ''' Same pattern as StopReadTagWithWait, with mWriteTagStopped set when WriteTagStop is
    ''' processed.
    ''' </summary>
    Public Function StopWriteTagWithWait(Optional Timeout_ms As Integer = ThreadSleep * 6) As Boolean
        Dim rVal As Boolean = False
        Call Me.StopWriteTag()
        If WaitForEvent(mWriteTagStopped, Timeout_ms, ResourceReader.ReadInt(7020) <> 0) Then
            rVal = True
        Else
            LogMessage(CType(ResourceReader.ReadInt(7028), Logger.LogLevel), "Timeout waiting on StopWriteTagWithWait")
        End If

        Return rVal
    End Function
    Public Sub StopWriteTag()
        mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStop))
    End Sub

    ''' <summary>
    ''' Each loop pass checks for stop, connects if needed, drains commands, applies pending
    ''' settings and then blocks on WaitAny. Exceptions are logged and the loop goes on, so only
    ''' StopEvent ends the thread.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        Dim WaitHandles() As System.Threading.WaitHandle
        Dim WaitResult As Integer
        Dim Done As Boolean

        ' The index order is what the Select Case relies on: 0 is stop, 1 is the queue, 2 is write
        ' and 3 is poll. WaitAny returns the lowest signaled index, so while mWriteTagEvent stays
        ' set a set mPollReaderEvent is not served.
        WaitHandles = New System.Threading.WaitHandle() {Me.StopEvent, mCommandQueue, mWriteTagEvent, mPollReaderEvent}
        Done = False
        WaitResult = -1
        Do
            Try
                If WaitForEvent(Me.StopEvent, ResourceReader.ReadInt(7068), ResourceReader.ReadInt(7072) <> 0) Then
                    Done = True
                    ' Both manual-reset signals are cleared on exit, so a later Start does not go
                    ' straight into a leftover write or poll pass.
                    Call mWriteTagEvent.Reset()
                    Call mPollReaderEvent.Reset()
                ElseIf Me.IsConnected = False Then
                    ' On failure, InitializeReader sleeps before returning, which paces the
                    ' reconnect attempts of this loop.
                    Call InitializeReader()
                Else
                    ' Every queued command runs before the wait, so a start and a stop queued
                    ' together are both applied in order.
                    While mCommandQueue.IsEmpty = False
                        Call ProcessCtrlCommand(mCommandQueue.Dequeue)
                    End While
                    ' This check comes after the commands because ReadTagStart and WriteTagStart
                    ' already call ConfigureReader, which resets the event, so the reader is not
                    ' configured twice.
                    If WaitForEvent(Me.mConfigurationChangeEvent, ResourceReader.ReadInt(7080), ResourceReader.ReadInt(7084) <> 0) Then
                        Call ConfigureReader()
                    End If
                    WaitResult = System.Threading.WaitHandle.WaitAny(WaitHandles, mWakeupInterval, ResourceReader.ReadInt(7088) <> 0)
                    Select Case WaitResult
                        ' Stop and queue signals need no work here. The top of the next loop pass
                        ' checks StopEvent and drains the queue.
                        Case 0, 1
                        Case 2
                            SyncLock mWriteTagLock
                                Call ProcessWriteTag()
                            End SyncLock
                        Case 3
                            Call ReadTagsOnAntennas(CByte(ResourceReader.ReadInt(7096)), CUShort(ResourceReader.ReadInt(7100)))
                        Case System.Threading.WaitHandle.WaitTimeout
                            ' No data this time, get the temperature from the reader
                            If mMercuryComm.ModuleGetTemperature(mTempDegreesC) = False Then
                                ' A failed temperature query is taken as a lost link. After
                                ' DisconnectReader, the next loop pass goes through
                                ' InitializeReader if the link no longer reports alive.
                                RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7104), CtrlState))
                                Call DisconnectReader()
                            End If
                    End Select
                End If
            Catch ex As Exception
                RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7108), CtrlState))
                LogMessage(CType(ResourceReader.ReadInt(7112), Logger.LogLevel), "Exception ThreadMain: {0}", ex.Message)
            End Try
        Loop While Done = False

        ' Reached only after StopEvent. The reader is disconnected and
        ' ConnectionStatusChanged(False) is raised before the final state.
        Call DisconnectReader()
        RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7124), CtrlState))
    End Sub

    ''' <summary>
    ''' Runs only on the reader thread from ThreadMain's drain loop, so it never races the read and
    ''' write passes.
    ''' </summary>
    Private Sub ProcessCtrlCommand(Cmd As CtrlEvent)
        Select Case Cmd.EventId
            Case CtrlEventId.ReadTagStart
                ' Configures before polling starts, so the first pass uses the current power and
                ' antenna settings.
                Call ConfigureReader()
                Call mPollReaderEvent.Set()
                Me.mIsIdle = False
                Call Me.SetState(CtrlState.ReadingTag)
                ' One-shot, with an Infinite period. After mProcessTimeOut_ms the timer callback
                ' queues ProcessTimeout.
                Call Me.mProcessTimeOutTimer.Change(mProcessTimeOut_ms, System.Threading.Timeout.Infinite)
            Case CtrlEventId.ReadTag
                Call Me.ReadSingleTag(CUShort(ResourceReader.ReadInt(7140)))
            Case CtrlEventId.ReadTagStop
                ' The timer is disarmed first, so a completed stop is not followed by a
                ' ProcessTimeout.
                Call Me.mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
                Call Me.mPollReaderEvent.Reset()
                Call Me.SetState(CtrlState.Stopped)
                Me.mIsIdle = True
                Call Me.mReadTagStopped.Set()
            Case CtrlEventId.WriteTagStart
                ' The data must be an EPCEncoding or Nothing. Any other type throws here, and
                ' ThreadMain's handler logs it.
                mNewTagToWrite = CType(Cmd.Data, EPCEncoding)
                mCurrentTagRec = Nothing
                Me.mIsIdle = False
                Call Me.SetState(CtrlState.WritingTag)
                Call ConfigureReader()
                ' The write signal is set only after configuring, so the first write pass uses the
                ' new settings.
                Call Me.mWriteTagEvent.Set()
                Call mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, System.Threading.Timeout.Infinite)
            Case CtrlEventId.TagWritten
                ' Queues WriteTagStop rather than stopping in place. The drain loop runs it right
                ' after this command, before the next wait.
                Call Me.StopWriteTag()
                RaiseEvent WriteDataResponse(Me, True, TryCast(Cmd.Data, UInt16()), Nothing)
            Case CtrlEventId.TagWriteFailed
                Call Me.StopWriteTag()
                ' TryCast leaves the reason Nothing when the data is not a String.
                Dim rsn As String = TryCast(Cmd.Data, String)
                RaiseEvent WriteDataResponse(Me, False, Nothing, rsn)
            Case CtrlEventId.WriteTagStop
                Call mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
                Call mWriteTagEvent.Reset()
                ' A set poll signal means a read is still active, so mIsIdle is left False. The
                ' state becomes Stopped in both branches.
                If Not WaitForEvent(mPollReaderEvent, ResourceReader.ReadInt(7188), ResourceReader.ReadInt(7192) <> 0) Then
                    mIsIdle = True
                    Call SetState(CtrlState.Stopped)
                Else
                    Call SetState(CtrlState.Stopped)
                End If
                Call Me.mWriteTagStopped.Set()
            Case CtrlEventId.ProcessTimeout
                ' Ends both polling and writing, but sets neither stop event, so callers waiting
                ' in StopReadTagWithWait or StopWriteTagWithWait are not released by a timeout.
                mIsIdle = True
                Call mPollReaderEvent.Reset()
                Call mWriteTagEvent.Reset()
                Call SetState(CtrlState.Stopped)
                RaiseEvent RFIDProcessTimeout(Me)
            Case CtrlEventId.ReadTagWithTID
            Case CtrlEventId.TagRead
            Case CtrlEventId.GetReaderStatus
            Case Else
        End Select
    End Sub

    Protected Sub SetState(NewState As CtrlState)
        ' StatusChange is raised before the new state is stored. Setting the same state twice
        ' raises it only once.
        If mCurrentState <> NewState Then
            RaiseEvent StatusChange(Me, NewState)
        End If
        mCurrentState = NewState
    End Sub

    Private Sub InitializeReader()
        Dim ErrMsg As String = Nothing
        ' Preset from resources. The connect methods overwrite it ByRef with the rate the reader
        ' answered at.
        Dim baud As Integer = ResourceReader.ReadInt(7216)
        RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7220), CtrlState))
        ' The USB serial number wins over the COM port. With neither set, a resource message is
        ' used, so the attempt is treated as failed.
        If mSerialNumber.IsEmptyString = False Then
            ErrMsg = Me.ConnectByUsbSerialNumber(mSerialNumber, baud)
        ElseIf mComPort.IsEmptyString = False Then
            ErrMsg = Me.ConnectByComPort(mComPort, baud)
        Else
            ErrMsg = StringResources.GetString(13213)
        End If
        If ErrMsg.IsEmptyString = False Then
            RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7224), CtrlState))
            ' Pauses before returning, because ThreadMain calls this again on its next pass while
            ' the link is down.
            System.Threading.Thread.Sleep(ResourceReader.ReadInt(7228))
            Return
        End If
        ' When the rate that answered differs from the resource value, the module is reset with a
        ' resource-defined argument before it is configured.
        If baud <> ResourceReader.ReadInt(7232) Then
            mMercuryComm.ModuleReset(ResourceReader.ReadInt(7236))
        End If
        ' Only a fully configured reader counts as connected. The serial number is read, then the
        ' connection, information and state events are raised, in that order.
        If ConfigureReaderForEpcTagReads() Then
            mReaderSerialNumber = mMercuryComm.ModuleSerialNumber
            RaiseEvent ConnectionStatusChanged(True)
            RaiseEvent ReaderInformationChange(Me, mMercuryComm.ReaderInfo, mReaderSerialNumber)
            RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7244), CtrlState))
            Me.mIsIdle = True
            Return
        End If
        ' Configuration failed, so the link is dropped and ConnectionStatusChanged(False) is
        ' raised. The next loop pass tries again.
        Call DisconnectReader()
    End Sub

    ''' <summary>
    ''' Reuses mMercuryComm, disconnecting it first. It returns Nothing on success, or an error text
    ''' when no rate in BaudRateList gets an answer. IsConnectedAtBaud is left unchanged when no
    ''' rate answers or the port is empty.
    ''' </summary>
    Private Function ConnectByComPort(ComPort As String, ByRef IsConnectedAtBaud As UInt32) As String
        If mMercuryComm Is Nothing Then
            mMercuryComm = NorthernApex.RFID.ThingMagic.MercuryComm.Create
        Else
            mMercuryComm.Disconnect()
        End If
        If ComPort.IsEmptyString = False Then
            For Each baud As Integer In BaudRateList
                mMercuryComm.Connect(ComPort, baud)
                If mMercuryComm.IsAlive Then
                    IsConnectedAtBaud = CUInt(baud)
                    Exit For
                End If
            Next
        End If
        If mMercuryComm.IsAlive = False Then
            Return StringResources.GetString(13274)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same flow as ConnectByComPort, but builds a new 8-N-1 USB serial connection for the given
    ''' serial number at each rate.
    ''' </summary>
    Private Function ConnectByUsbSerialNumber(SerialNumber As String, ByRef IsConnectedAtBaud As Int32) As String
        If mMercuryComm Is Nothing Then
            mMercuryComm = NorthernApex.RFID.ThingMagic.MercuryComm.Create
        Else
            mMercuryComm.Disconnect()
        End If
        If SerialNumber.IsEmptyString = False Then
            For Each baud As Integer In BaudRateList
                Dim Conn As New NorthernApex.FTDI.FTDIUSBConnection(SerialNumber, baud, NorthernApex.FTDI.FTDI.Data_Bits.EightDataBits, NorthernApex.FTDI.FTDI.Parity.NONE, NorthernApex.FTDI.FTDI.Stop_Bits.Stop_Bit_1)
                Call mMercuryComm.Connect(Conn)
                If mMercuryComm.IsAlive Then
                    IsConnectedAtBaud = baud
                    Exit For
                End If
            Next
        End If
        If mMercuryComm.IsAlive = False Then
            Return StringResources.GetString(13274)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Raises ConnectionStatusChanged(False) even when the link was already down, and always
    ''' returns 0.
    ''' </summary>
    Private Function DisconnectReader() As Integer
        If mMercuryComm IsNot Nothing Then
            If mMercuryComm.IsAlive Then
                mMercuryComm.Disconnect()
            End If
        End If
        RaiseEvent ConnectionStatusChanged(False)
        Return 0
    End Function

    ''' <summary>
    ''' Reads the current region into sav, switches to a resource-defined region and back to sav,
    ''' then applies three reader settings. Each step runs only if the one before succeeded, and the
    ''' chain ends with ConfigureReader.
    ''' </summary>
    Private Function ConfigureReaderForEpcTagReads() As Boolean
        Dim rVal As Boolean = False
        Dim sav As NorthernApex.RFID.ThingMagic.RegionCodes
        sav = CType(ResourceReader.ReadInt(7276), RegionCodes)
        mMercuryComm.RegionGet(sav)
        rVal = mMercuryComm.RegionSet(CUShort(ResourceReader.ReadInt(7280)))
        If rVal Then
            rVal = mMercuryComm.RegionSet(sav)
        End If
        If rVal Then
            rVal = mMercuryComm.ConfigSet(CType(ResourceReader.ReadInt(7284), ReaderConfigCode), CByte(ResourceReader.ReadInt(7288)))
        End If
        If rVal Then
            rVal = mMercuryComm.ConfigSet(CType(ResourceReader.ReadInt(7292), ReaderConfigCode), CByte(ResourceReader.ReadInt(7296)))
        End If
        If rVal Then
            rVal = mMercuryComm.ConfigSet(CType(ResourceReader.ReadInt(7300), ReaderConfigCode), CByte(ResourceReader.ReadInt(7304)))
        End If

        ' The result of this hardware-specific setting is not assigned, so a failure here does not
        ' stop the chain.
        If rVal And CInt(mMercuryComm.ReaderInfo.HardwareVersion) = ResourceReader.ReadInt(7308) Then
            Call mMercuryComm.ConfigSet(CType(ResourceReader.ReadInt(7312), ReaderConfigCode), CByte(ResourceReader.ReadInt(7316)))
        End If

        If rVal Then
            rVal = ConfigureReader()
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' The event is reset before any field is read, so a setting changed during this call signals
    ''' again and is applied on the next loop pass. Steps stop at the first failure, and the later
    ''' ones are skipped.
    ''' </summary>
    Private Function ConfigureReader() As Boolean
        Dim rVal As Boolean = False
        Call mConfigurationChangeEvent.Reset()
        ' The stored power is clamped again here, because the limits are only known once a reader
        ' is connected.
        Call FixTxPower(mTxPower_dBm)
        ' CUShort rounds the scaled value to the nearest integer, with halves going to even, and
        ' throws OverflowException if it falls outside 0 to 65535.
        rVal = mMercuryComm.ReadTxPowerSet(CUShort(mTxPower_dBm * ResourceReader.ReadDouble(7324)))
        If rVal Then
            rVal = mMercuryComm.WriteTxPowerSet(CUShort(mTxPower_dBm * ResourceReader.ReadDouble(7332)))
        End If
        If rVal Then
            rVal = mMercuryComm.AntennaConfigSet(mAntenna, mAntenna)
        End If
        If rVal Then
            ' Gen2 session and target are sent as Bytes within the chain of ProtocolSet calls.
            rVal = mMercuryComm.ProtocolSet(CType(ResourceReader.ReadInt(7340), ProtocolValue), CByte(ResourceReader.ReadInt(7344)), Nothing, CByte(mGen2Session))
        End If
        If rVal Then
            rVal = mMercuryComm.ProtocolSet(CType(ResourceReader.ReadInt(7348), ProtocolValue), CByte(ResourceReader.ReadInt(7352)), CByte(ResourceReader.ReadInt(7356)), Nothing)
        End If
        If rVal Then
            rVal = mMercuryComm.ProtocolSet(CType(ResourceReader.ReadInt(7360), ProtocolValue), CByte(ResourceReader.ReadInt(7364)), CByte(ResourceReader.ReadInt(7368)), CByte(mGen2Target))
        End If
        If rVal Then
            rVal = mMercuryComm.ProtocolSet(CType(ResourceReader.ReadInt(7372), ProtocolValue), CByte(ResourceReader.ReadInt(7376)), Nothing, CByte(ResourceReader.ReadInt(7380)))
        End If
        Return rVal
    End Function

    ''' <summary>
    ''' Ends a write attempt: reports the record, stops further write passes, disarms the timeout
    ''' and sets a resource-defined state. mWriteTagStopped is not set.
    ''' </summary>
    Private Sub CompleteTagWrite(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        Call mWriteTagEvent.Reset()
        Call mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        Call Me.SetState(CType(ResourceReader.ReadInt(7392), CtrlState))
    End Sub

    ''' <summary>
    ''' One write attempt. It runs an inventory and ends the write when several tags are present or
    ''' a tag other than the locked one appears. Otherwise it creates or advances the tag's record
    ''' by its status and stores the record back. It returns True even when no tag or no inventory
    ''' result was seen.
    ''' </summary>
    Private Function ProcessWriteTag() As Boolean
        Dim rVal As Boolean
        Dim Result As Boolean = True
        Dim IsNewTag As Boolean = False
        Dim TagsFound As List(Of C1G2.RFIDTag) = Nothing
        Try
            If ReadTagsWithData(CByte(ResourceReader.ReadInt(7404)), CUShort(ResourceReader.ReadInt(7408)), TagsFound) Then
                If TagsFound.Count <> 0 Then
                    Dim MultiRec As TagRecord
                    ' For example, three tags in the field end the write with the resource message
                    ' followed by "3".
                    If TagsFound.Count > 1 Then
                        ' More than one tag in the field
                        MultiRec = Nothing
                        ' When a write is locked onto a tag that already has a record, that record
                        ' carries the error. Otherwise a new error record is made.
                        If Not String.IsNullOrEmpty(mActivationKey) AndAlso mWriteTagMgr.ContainsKey(mActivationKey) Then
                            MultiRec = mWriteTagMgr(mActivationKey)
                            MultiRec.LastError = StringResources.GetString(13309) & TagsFound.Count.ToString
                            MultiRec.ErrorCode = CType(ResourceReader.ReadInt(7416), TagRecord.TagError)
                        Else
                            MultiRec = New TagRecord(StringResources.GetString(13309) & TagsFound.Count.ToString, CType(ResourceReader.ReadInt(7420), TagRecord.TagError))
                        End If
                        mActivationKey = Nothing
                        Call CompleteTagWrite(MultiRec)
                        rVal = False
                        Return rVal
                    End If

                    Dim Tag As C1G2.RFIDTag = TagsFound(0)
                    Dim TagRec As TagRecord = Nothing
                    ' A set key means earlier passes locked onto one tag. The compare uses a case
                    ' flag from resources, and any other EPC ends the write.
                    If Not String.IsNullOrEmpty(mActivationKey) Then
                        If String.Compare(mActivationKey, Tag.EPCString, ResourceReader.ReadInt(7432) <> 0) <> 0 Then
                            LogMessage(CType(ResourceReader.ReadInt(7436), Logger.LogLevel), StringResources.GetString(13366), mActivationKey, Tag.EPCString)
                            If mWriteTagMgr.ContainsKey(mActivationKey) Then
                                TagRec = mWriteTagMgr(mActivationKey)
                                TagRec.ErrorCode = CType(ResourceReader.ReadInt(7452), TagRecord.TagError)
                                TagRec.LastError = StringResources.GetString(13475) & TagRec.Key & StringResources.GetString(13562) & Tag.EPCString
                            Else
                                TagRec = New TagRecord(StringResources.GetString(13581) & mActivationKey & StringResources.GetString(13562) & Tag.EPCString, CType(ResourceReader.ReadInt(7456), TagRecord.TagError))
                            End If
                            mActivationKey = Nothing
                            Call CompleteTagWrite(TagRec)
                            rVal = False
                            Return rVal
                        End If
                    End If
                    ' First sight of an EPC creates its record, and HandleTagWriteNewTag may
                    ' already attempt the write. The status switch below is skipped on this pass.
                    If Not mWriteTagMgr.ContainsKey(Tag.EPCString) Then
                        Call HandleTagWriteNewTag(Tag)
                        IsNewTag = True
                    End If
                    TagRec = mWriteTagMgr(Tag.EPCString)
                    ' Locks later passes onto this tag.
                    mActivationKey = Tag.EPCString
                    If Not IsNewTag Then
                        ' The status is taken relative to a resource-defined base, so each case is
                        ' an offset from it.
                        Select Case CInt(TagRec.Status) - ResourceReader.ReadInt(7468)
                            Case 3
                                TagRec.LastError = StringResources.GetString(13670)
                                TagRec.ErrorCode = CType(ResourceReader.ReadInt(7472), TagRecord.TagError)
                                mActivationKey = Nothing
                                Call CompleteTagWrite(TagRec)
                            Case 4, 5
                                mActivationKey = Nothing
                                Call CompleteTagWrite(TagRec)
                            ' Attempts the write through IsEpcEqualOnBitCount and sets the status
                            ' by whether that call succeeded.
                            Case 0, 1
                                If IsEpcEqualOnBitCount(TagRec.CurrentBinaryEpc, TagRec.NewTag.AsWords) Then
                                    TagRec.Status = CType(ResourceReader.ReadInt(7476), TagRecord.TagStatus)
                                Else
                                    TagRec.Status = CType(ResourceReader.ReadInt(7480), TagRecord.TagStatus)
                                End If
                            Case 2
                                ' When the tag's EPC still differs from the target, the write is
                                ' tried again. When it equals the target, the write is confirmed
                                ' and ended.
                                If Not (Tag.EPCData = TagRec.NewTag) Then
                                    TagRec.Status = CType(ResourceReader.ReadInt(7484), TagRecord.TagStatus)
                                    If IsEpcEqualOnBitCount(TagRec.CurrentBinaryEpc, TagRec.NewTag.AsWords) Then
                                        TagRec.Status = CType(ResourceReader.ReadInt(7488), TagRecord.TagStatus)
                                    Else
                                        TagRec.Status = CType(ResourceReader.ReadInt(7492), TagRecord.TagStatus)
                                    End If
                                Else
                                    Call mWriteTagEvent.Reset()
                                    TagRec.Status = CType(ResourceReader.ReadInt(7496), TagRecord.TagStatus)
                                    TagRec.ErrorCode = CType(ResourceReader.ReadInt(7500), TagRecord.TagError)
                                    mActivationKey = Nothing
                                    Call CompleteTagWrite(TagRec)
                                End If
                        End Select
                    End If
                    ' Writes the record back under its own key. For a new tag this is the object
                    ' HandleTagWriteNewTag just added.
                    mWriteTagMgr(TagRec.Key) = TagRec
                End If
            End If
            rVal = Result
        Catch ex As Exception
            ' Exceptions are logged and turn the result to False. The write signal stays set, so
            ' the next pass tries again.
            LogMessage(CType(ResourceReader.ReadInt(7504), Logger.LogLevel), StringResources.GetString(13711), ex)
            rVal = False
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' TagsFound is always a new list, even on failure, so callers can read Count without a Nothing
    ''' check. Only tags carrying TagData are kept, gathered in batches while MoreTagsAvailable
    ''' reports more. The return value is the result of the last reader call made.
    ''' </summary>
    Private Function ReadTagsWithData(WordCount As Byte, MaxTagsRead As UInt16, ByRef TagsFound As List(Of C1G2.RFIDTag)) As Boolean
        TagsFound = New List(Of C1G2.RFIDTag)
        Dim TagBuffer As List(Of C1G2.RFIDTag) = New List(Of C1G2.RFIDTag)
        Dim TagCount As Byte = 0
        Dim rVal As Boolean = False
        Dim MoreTags As Integer = 0
        Try
            rVal = mMercuryComm.TagBufferClear
            rVal = mMercuryComm.GEN2TagInventory(CType(ResourceReader.ReadInt(7532), AntennaSelection), CType(ResourceReader.ReadInt(7536), C1G2.MemoryBank), CUInt(ResourceReader.ReadInt(7540)), WordCount, MaxTagsRead, TagCount)
            If rVal Then
                If TagCount > 0 Then
                    Do
                        rVal = mMercuryComm.TagMetaDataGet(CType(ResourceReader.ReadInt(7548), MetaDataFlags), TagBuffer)
                        For Each tagItem As C1G2.RFIDTag In TagBuffer
                            If tagItem.TagData IsNot Nothing Then
                                TagsFound.Add(tagItem)
                            End If
                        Next
                        rVal = mMercuryComm.MoreTagsAvailable(MoreTags)
                    Loop While MoreTags > 0
                End If
            End If

            ' A failure with a nonzero error code sets a resource-defined state, unless the code
            ' equals one resource-defined value.
            If rVal = False Then
                If mMercuryComm.ErrorCode <> 0 Then
                    If mMercuryComm.ErrorCode <> ResourceReader.ReadInt(7556) Then
                        Call Me.SetState(CType(ResourceReader.ReadInt(7560), CtrlState))
                    End If
                End If
            End If
        Catch ex As Exception
            LogMessage(CType(ResourceReader.ReadInt(7564), Logger.LogLevel), "Exception: {0}", ex.Message)
            Call Me.SetState(CType(ResourceReader.ReadInt(7576), CtrlState))
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Builds the record for a tag seen for the first time. An exact match with the target is
    ''' recorded as done. A VALVE128 or EVXA96 tag is marked not initialized, which is the only case
    ''' that returns True. Any other tag gets a write attempt, and its status depends on the result.
    ''' ProcessWriteTag calls it only when the key is absent.
    ''' </summary>
    Protected Function HandleTagWriteNewTag(TA As C1G2.RFIDTag) As Boolean
        Dim rVal As Boolean = False
        Dim TR As New TagRecord(TA.EPCData, TA.TagData, mNewTagToWrite)
        If TA.EPCData = mNewTagToWrite Then
            TR.Status = CType(ResourceReader.ReadInt(7584), TagRecord.TagStatus) ' Programmed
        Else
            Dim Valve As VALVE128 = TryCast(TA.EPCData, VALVE128)
            Dim Evxa As EVXA96 = TryCast(TA.EPCData, EVXA96)
            If Valve IsNot Nothing OrElse Evxa IsNot Nothing Then
                ' valid tag, but maybe not flagged
                TR.LastError = "VALVE not initialized"
                TR.Status = CType(ResourceReader.ReadInt(7592), TagRecord.TagStatus)   'Tag Not Initialized
                rVal = True
            End If
            If rVal = False Then
                If IsEpcEqualOnBitCount(TR.CurrentBinaryEpc, TR.NewTag.AsWords) Then
                    TR.Status = CType(ResourceReader.ReadInt(7600), TagRecord.TagStatus)  ' EPC match out to serial number, programmed by us, but did not get response
                Else
                    TR.Status = CType(ResourceReader.ReadInt(7604), TagRecord.TagStatus)  ' Different EPC Found
                End If
            End If
        End If
        mWriteTagMgr.Add(TR.Key, TR)
        Return rVal
    End Function

    ''' <summary>
    ''' Uses a resource-defined bit length.
    ''' </summary>
    Private Function IsEpcEqualOnBitCount(cur As Byte(), act As UInt16()) As Boolean
        Return IsEpcEqualOnBitCount(cur, CUInt(ResourceReader.ReadInt(7608)), act)
    End Function

    ''' <summary>
    ''' Returns whether GEN2WriteTagData succeeded: act is written into tag memory, addressing only
    ''' tags matched by a SelectFilter built from cur, with bitLen passed through. Exceptions give
    ''' False.
    ''' </summary>
    Private Function IsEpcEqualOnBitCount(cur As Byte(), bitLen As UInt32, act As UInt16()) As Boolean
        Dim rVal As Boolean = False
        Try
            Dim MB As SelectFilter
            Call mMercuryComm.TagBufferClear()
            MB = New SelectFilter(CType(ResourceReader.ReadInt(7616), SelectContents), ResourceReader.ReadInt(7620) <> 0, ResourceReader.ReadInt(7624) <> 0, CUInt(ResourceReader.ReadInt(7628)), CUShort(ResourceReader.ReadInt(7632)), cur)
            rVal = mMercuryComm.GEN2WriteTagData(bitLen, CType(ResourceReader.ReadInt(7636), C1G2.MemoryBank), CUInt(ResourceReader.ReadInt(7640)), MB, act, CUShort(ResourceReader.ReadInt(7644)))
        Catch ex As Exception
            rVal = False
        End Try
        Return rVal
    End Function


    ''' <summary>
    ''' Reports a failed record and logs it. Unlike CompleteTagWrite, it leaves the write signal and
    ''' timer alone.
    ''' </summary>
    Private Sub HandleTagWriteNewFail(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        LogMessage(CType(ResourceReader.ReadInt(7652), Logger.LogLevel), "TagWriteFailed: {0}", TagRec.ToString)
    End Sub

    Private Sub HandleTagWriteNewSuccess(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        LogMessage(CType(ResourceReader.ReadInt(7664), Logger.LogLevel), "TagWriteSuccess: {0}", TagRec.ToString)
    End Sub

    ''' <summary>
    ''' Same steps as CompleteTagWrite, plus a log line.
    ''' </summary>
    Private Sub HandleTagWriteFoundWrite(TagRec As TagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        Call mWriteTagEvent.Reset()
        Call mProcessTimeOutTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
        Call Me.SetState(CType(ResourceReader.ReadInt(7684), CtrlState))
        LogMessage(CType(ResourceReader.ReadInt(7688), Logger.LogLevel), "TagWriteFoundWrite: {0}", TagRec.ToString)
    End Sub

    ''' <summary>
    ''' Single read with one metadata fetch and no MoreTagsAvailable loop. Errors are caught before
    ''' the report, so RFIDTagsRead is always raised, with an empty list when nothing was read.
    ''' </summary>
    Private Sub ReadSingleTag(Optional MaxTagsRead As UInt16 = DEFAULT_TAG_READ_LIMIT)
        Dim TagBuffer As List(Of C1G2.RFIDTag) = New List(Of C1G2.RFIDTag)
        Dim TagsRead As List(Of C1G2.RFIDTag) = New List(Of C1G2.RFIDTag)
        Dim SerializedTagsRead As New List(Of TagActivity)
        Dim TagCount As Byte
        Dim rVal As Boolean = True
        Try
            rVal = mMercuryComm.TagBufferClear
            rVal = mMercuryComm.TagReadSingle(TagCount, MaxTagsRead)
            If rVal Then
                If TagCount > 0 Then
                    rVal = mMercuryComm.TagMetaDataGet(CType(ResourceReader.ReadInt(7708), MetaDataFlags), TagBuffer)
                End If
            End If
            If rVal = False Then
                If mMercuryComm.ErrorCode <> 0 Then
                    RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7712), CtrlState))
                End If
            End If
            TagsRead.AddRange(TagBuffer)
        Catch ex As Exception
            LogMessage(CType(ResourceReader.ReadInt(7716), Logger.LogLevel), "Exception: {0}", ex.Message)
            RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7728), CtrlState))
        End Try

        For Each tagItem As C1G2.RFIDTag In TagBuffer
            If tagItem.TagData IsNot Nothing Then
                SerializedTagsRead.Add(New TagActivity(tagItem.EPCData, tagItem.Antenna, tagItem.RSSI, tagItem.TagData))
            End If
        Next
        RaiseEvent RFIDTagsRead(Me, SerializedTagsRead)

    End Sub

    ''' <summary>
    ''' One poll pass. Current is a Static local, so it keeps its value between passes. With
    ''' UseMultiAntenna it switches on each pass based on its previous value, and without it a fixed
    ''' resource-defined selection is used.
    ''' </summary>
    Private Sub ReadTagsOnAntennas(WordCount As Byte, Optional MaxTagsRead As UInt16 = DEFAULT_TAG_READ_LIMIT)
        Dim TagCount As Byte
        Dim TagsRead As List(Of C1G2.RFIDTag) = New List(Of C1G2.RFIDTag)
        Dim TagBuffer As List(Of C1G2.RFIDTag) = New List(Of C1G2.RFIDTag)
        Dim SerializedTagsRead As New List(Of TagActivity)
        Dim TotalTags As Integer = 0
        Dim rVal As Boolean = True
        Dim MoreTags As Integer = 0
        Static Current As AntennaSelection = CType(ResourceReader.ReadInt(7752), AntennaSelection)

        If Not Me.UseMultiAntenna Then
            Current = CType(ResourceReader.ReadInt(7764), AntennaSelection)
        Else
            Select Case Current
                Case CType(0, AntennaSelection), CType(2, AntennaSelection)
                    Current = CType(ResourceReader.ReadInt(7768), AntennaSelection)
                Case CType(1, AntennaSelection)
                    Current = CType(ResourceReader.ReadInt(7772), AntennaSelection)
            End Select
        End If
        Try
            rVal = mMercuryComm.TagBufferClear
            rVal = mMercuryComm.GEN2TagInventory(Current, CType(ResourceReader.ReadInt(7776), C1G2.MemoryBank), CUInt(ResourceReader.ReadInt(7780)), WordCount, MaxTagsRead, TagCount)
            ' Only this one inventory counts. When it finds nothing, the metadata loop is skipped
            ' and an empty list is reported.
            TotalTags += TagCount
            If TotalTags > 0 Then
                ' Metadata is fetched in batches until the reader reports no more, and each batch
                ' is appended to TagsRead.
                Do
                    rVal = mMercuryComm.TagMetaDataGet(CType(ResourceReader.ReadInt(7788), MetaDataFlags), TagBuffer)
                    rVal = mMercuryComm.MoreTagsAvailable(MoreTags)
                    TagsRead.AddRange(TagBuffer)
                Loop While MoreTags > 0
            End If
            ' rVal holds the result of the last reader call, so an earlier failed call can be
            ' masked by a later success.
            If rVal = False Then
                If mMercuryComm.ErrorCode <> 0 Then
                    RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7796), CtrlState))
                End If
            End If
        Catch ex As Exception
            LogMessage(CType(ResourceReader.ReadInt(7800), Logger.LogLevel), "Exception: {0}", ex.Message)
            RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7812), CtrlState))
        End Try

        ' Tags without TagData are dropped. The event is raised after the Try, so each poll pass
        ' produces exactly one RFIDTagsRead.
        For Each tagItem As C1G2.RFIDTag In TagsRead
            If tagItem.TagData IsNot Nothing Then
                SerializedTagsRead.Add(New TagActivity(tagItem.EPCData, tagItem.Antenna, tagItem.RSSI, tagItem.TagData))
            End If
        Next
        RaiseEvent RFIDTagsRead(Me, SerializedTagsRead)
    End Sub

    ''' <summary>
    ''' Raises a resource-defined state when the module reports not connected, otherwise republishes
    ''' the reader information and serial number.
    ''' </summary>
    Private Sub ConfigureForActivatedAntennaPorts()
        If mMercuryComm.ModuleIsConnected = False Then
            RaiseEvent StatusChange(Me, CType(ResourceReader.ReadInt(7816), CtrlState))
        Else
            RaiseEvent ReaderInformationChange(Me, mMercuryComm.ReaderInfo, mReaderSerialNumber)
        End If
    End Sub

    ''' <summary>
    ''' Its signature fits a timer callback. It queues ReadTagStart, so reading restarts with the
    ''' current mProcessTimeOut_ms.
    ''' </summary>
    Private Sub ResetTriggerHandler(State As Object)
        ' Here we'll restart the ReadTag
        Call mCommandQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStart))
    End Sub

    ''' <summary>
    ''' Returns True when device information came back, and only then overwrites SerialNumber. A
    ''' resource value is passed to the device search.
    ''' </summary>
    Public Shared Function DetectUSBReader(ByRef SerialNumber As String) As Boolean
        Dim dInfoList As NorthernApex.FTDI.FTDI.DeviceInfo = Nothing
        Dim rVal As Boolean = NorthernApex.RFID.ThingMagic.MercuryComm.Detect_USB_Devices(CUInt(ResourceReader.ReadInt(7824)), dInfoList)
        If dInfoList IsNot Nothing Then SerialNumber = dInfoList.SerialNumber
        Return dInfoList IsNot Nothing
    End Function
    ''' <summary>
    ''' Uses a temporary instance and leaves mMercuryComm untouched, so it can run without the
    ''' reader thread. Any exception counts as not found.
    ''' </summary>
    Public Shared Function DetectReader(ComPort As String) As Boolean
        Dim rVal As Boolean = False
        Dim MC As MercuryComm = NorthernApex.RFID.ThingMagic.MercuryComm.Create
        Try
            Call MC.Connect(ComPort)
            rVal = MC.IsAlive
            Call MC.Disconnect()
            MC = Nothing
        Catch ex As Exception
            rVal = False
        End Try
        Return rVal
    End Function

#Region "Reader connection"
    ''' <summary>
    ''' COM port numbers the options form accepts.
    ''' </summary>
    Public ReadOnly Property MinimumPort As Integer = 1
    Public ReadOnly Property MaximumPort As Integer = 256

    ''' <summary>
    ''' Connects by the reader's USB serial number, as DetectUSBReader found it.
    ''' </summary>
    Public Sub Connect(ReaderSerialNumber As String)
        Me.SerialNumber = ReaderSerialNumber
        Call Me.ConnectMoxy()
    End Sub

    ''' <summary>
    ''' Starts the reader thread, which connects by SerialNumber or ComPort.
    ''' </summary>
    Public Sub ConnectMoxy()
        ' Calling this again while the thread runs has no effect.
        If Not Me.IsRunning Then
            Call Me.Start()
        End If
    End Sub

    Public Sub Disconnect()
        ' Waits up to 1500 ms for the thread to stop. On its way out, the thread disconnects the
        ' reader.
        Call Me.Stop(ThreadSleep * 6)
    End Sub

    ''' <summary>
    ''' Has the reader thread apply the antenna and power settings before its next wait.
    ''' </summary>
    Public Sub CommitSettings()
        Call Me.mConfigurationChangeEvent.Set()
    End Sub

    Public Sub SetTimeout(Timeout_ms As Double)
        ' CInt rounds halves to even, so 1500.5 becomes 1500 and 1501.5 becomes 1502. The value
        ' applies from the next start command, and a timer already running is not re-armed.
        Me.mProcessTimeOut_ms = CInt(Timeout_ms)
    End Sub

    Public Function GetVersion() As String
        ' Nothing before the first connection attempt, or while no reader information is
        ' available.
        Return If(mMercuryComm Is Nothing OrElse mMercuryComm.ReaderInfo Is Nothing, Nothing, mMercuryComm.ReaderInfo.SoftwareVersion)
    End Function
#End Region

End Class
