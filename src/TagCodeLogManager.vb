' Tracks RFID tags during a write-and-verify process and describes tag events for logging.
' WriteTagManager keeps one TagRecord per original EPC, sorted by that EPC's hex string; repeated
' reads only change the stored record's status and last-seen time. TagRecord carries the original
' and new EPC encodings, the TID words, timestamps, a status and an error code, and counts as
' expired after 2500 ms without an update. TagObservation is a serializable record of an event at
' a station that keeps a raw EPC string and a parsed EPCEncoding in step. TagSNLog pairs a
' manufacture date with a 16-bit serial number.
Imports System.Data.SQLite
Imports NorthernApex.Banjo
Imports NorthernApex
Imports NorthernApex.Utility
Imports NorthernApex.RFID.EPCglobal.TDS

Public Class WriteTagManager
    Inherits SortedList(Of String, TagRecord)

    ''' <summary>
    ''' When the key already exists, the incoming object is dropped: its NewTag, TID, error code and
    ''' FirstSeen are not merged into the stored record.
    ''' </summary>
    Public Sub UpsertTagRecord(TagRec As TagRecord)
        Try
            ' Records are keyed by their original tag (Key), as the reader keeps them, so a tag
            ' already tracked keeps one entry whatever its status.
            If MyBase.ContainsKey(TagRec.Key) Then
                ' Takes the incoming status and refreshes LastSeen.
                MyBase.Item(TagRec.Key).Update(TagRec.Status)
            Else
                ' The caller's instance itself is stored, so later changes the caller makes to
                ' TagRec show up in the list.
                MyBase.Add(TagRec.Key, TagRec)
            End If
        Catch ex As Exception
            ' A record without an original tag makes Key throw, and it ends up here
            ' instead of being added.
            Logger.Log(Logger.LogLevel.Error, "Exception in UpsertTagRecord", ex.Message)
        End Try

    End Sub

End Class

Public Class TagRecord

    ''' <summary>
    ''' Members after Read count up by one, so WriteError is 2 and Expired is 9.
    ''' </summary>
    Public Enum TagStatus As Integer
        None = 0
        Read = 1
        WriteError
        WriteSuccess
        Verified
        AlreadyValveTag
        NotValveTag
        Visibility
        WrongPartNumber
        Expired
    End Enum

    ''' <summary>
    ''' Members after Success count up by one, so NewTagError is 2 and WriteFail is 8.
    ''' </summary>
    Public Enum TagError As Integer
        None = 0
        Success = 1
        NewTagError
        MultiTagError
        AlreadyVerified
        NotValveTag
        WrongPartNumber
        NoTagFound
        WriteFail
    End Enum

    ''' <summary>
    ''' Idle limit used by IsExpired, in milliseconds.
    ''' </summary>
    Const MIN_IDLE_MS As Integer = 2500

    Private mOriginalTag As EPCEncoding = Nothing
    Private mNewTag As EPCEncoding = Nothing
    Private mTID() As UInt16
    Private mFirstSeen As DateTime
    Private mLastSeen As DateTime
    Private mError As TagError
    Private mLastError As String
    Private mStatus As TagStatus = TagStatus.None

    ''' <summary>
    ''' Both timestamps start at the same instant, so a new record is not expired and FirstSeen
    ''' equals LastSeen.
    ''' </summary>
    Public Sub New()
        mFirstSeen = DateTime.Now
        mLastSeen = DateTime.Now
        mStatus = TagStatus.None
    End Sub

    ''' <summary>
    ''' Does not chain to New(), so both timestamps stay DateTime.MinValue and IsExpired is True at
    ''' once. With no original tag, Key, CurrentBinaryEpc and ToString throw on this record.
    ''' </summary>
    Public Sub New(ErrMsg As String, ErrorCode As TagError)
        mError = ErrorCode
        mLastError = ErrMsg
    End Sub

    Public Sub New(OriginalTag As EPCEncoding, TagTID() As UInt16)
        Me.New()
        mOriginalTag = OriginalTag.Clone
        mTID = ArrayEx.Clone(TagTID)
        mStatus = TagStatus.Read
    End Sub

    ''' <summary>
    ''' NewTag must not be Nothing, because Clone is called on it.
    ''' </summary>
    Public Sub New(OriginalTag As EPCEncoding, TagTID() As UInt16, NewTag As EPCEncoding)
        Me.New()
        mOriginalTag = OriginalTag.Clone
        mTID = ArrayEx.Clone(TagTID)
        mNewTag = NewTag.Clone
        mStatus = TagStatus.WriteSuccess
    End Sub

    Public ReadOnly Property IsSuccess As Boolean
        Get
            ' Both parts must hold: a Verified record whose ErrorCode is still the default None
            ' (0) gives False, so ErrorCode has to be set to Success explicitly.
            Return (mStatus = TagStatus.Verified) And (mError = TagError.Success)
        End Get
    End Property

    Public ReadOnly Property IsExpired As Boolean
        Get
            ' Example: last seen 3000 ms ago gives 3000 > 2500, so True; exactly 2500 ms gives
            ' False.
            Return (DateTime.Now.Subtract(mLastSeen).TotalMilliseconds > MIN_IDLE_MS)
        End Get
    End Property

    ''' <summary>
    ''' Error code and FirstSeen are left unchanged; only this and the LastSeen setter move the idle
    ''' clock.
    ''' </summary>
    Public Sub Update(NewStatus As TagStatus)
        mLastSeen = DateTime.Now
        mStatus = NewStatus
    End Sub

    Public Property Status As TagStatus
        Get
            Return mStatus
        End Get
        Set(value As TagStatus)
            mStatus = value
        End Set
    End Property

    Public Property ErrorCode As TagError
        Get
            Return mError
        End Get
        Set(value As TagError)
            mError = value
        End Set
    End Property

    Public ReadOnly Property FirstSeen As DateTime
        Get
            Return mFirstSeen
        End Get
    End Property

    Public Property LastSeen As DateTime
        Get
            Return mLastSeen
        End Get
        Set(value As DateTime)
            mLastSeen = value
        End Set
    End Property

    Public Property LastError As String
        Get
            Return mLastError
        End Get
        Set(value As String)
            mLastError = value
        End Set
    End Property

    Public ReadOnly Property OriginalTag As EPCEncoding
        Get
            Return mOriginalTag
        End Get
    End Property

    Public ReadOnly Property TIDAsString As String
        Get
            ' A null or empty TID both give Nothing rather than an empty string; otherwise the
            ' words are joined with empty separators.
            Return If(mTID Is Nothing OrElse mTID.Length = 0, Nothing, ArrayEx.AsString(mTID, "", ""))
        End Get
    End Property

    Public ReadOnly Property TIDAsBytes As Byte()
        Get
            Dim retVal As Byte()
            ' Unlike TIDAsString, an empty TID array still goes through the writer, and only a
            ' null TID gives Nothing.
            If mTID Is Nothing Then
                retVal = Nothing
            Else
                Dim writer As New ByteWriter
                writer.Add(mTID)
                retVal = writer.AsBytes()
            End If
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' The original tag's EPC as the reader reports it (RFIDTag.EPCString); the write records are
    ''' kept under it.
    ''' </summary>
    Public ReadOnly Property Key As String
        Get
            Return mOriginalTag.AsHexString()
        End Get
    End Property

    ''' <summary>
    ''' The original tag's EPC bytes, high byte first, which select the tag for a write.
    ''' </summary>
    Public ReadOnly Property CurrentBinaryEpc As Byte()
        Get
            ' Requires an original tag; with none, AsWords is called on Nothing and throws.
            Dim writer As New ByteWriter
            writer.Add(mOriginalTag.AsWords())
            Return writer.AsBytes()
        End Get
    End Property

    Public ReadOnly Property NewTag As EPCEncoding
        Get
            Return mNewTag
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Uses the binary form of the EPCs, not the hex Key.
        Dim retVal As String = mOriginalTag.AsBinaryString() & ", " & mStatus.ToString
        If Me.NewTag IsNot Nothing Then
            retVal = retVal & ", " & Me.NewTag.AsBinaryString()
        End If
        Return retVal
    End Function

End Class

''' <summary>
''' The debugger shows ToString's result without surrounding quotes.
''' </summary>
<Serializable()> <CLSCompliant(False)> <DebuggerDisplay("{ToString(),nq}")>
Public Class TagObservation
    <Xml.Serialization.XmlIgnore> Public IdentKey As Long
    ''' <summary>
    ''' mEPCData and mTagId are kept paired by the EPCData and TagId setters: a parsed tag makes
    ''' mEPCData its binary string, and unparsable text leaves mTagId Nothing.
    ''' </summary>
    Protected mEPCData As String  'Resource Unique ID
    Protected mTagId As EPCEncoding
    Public ObservationDate As DateTime
    Public RFIDTID As String
    Public Antenna As Integer
    Public StationName As String
    Public ObsType As ObservationType
    Public ErrorCode As Integer

    Public Sub New()
        'Do nothing
    End Sub

    ''' <summary>
    ''' The EPCData setter runs after the shared constructor, so the text is parsed and TagId filled
    ''' when it is a valid encoding.
    ''' </summary>
    Public Sub New(ObservationTime As DateTime, EPCData As String, TagTID As String, StationName As String, ObsType As ObservationType, ErrorCode As Integer)
        Me.New(ObservationTime, TagTID, StationName, ObsType, ErrorCode)
        Me.EPCData = EPCData
    End Sub

    Public Sub New(ObservationTime As DateTime, TagId As EPCEncoding, TagTID As String, StationName As String, ObsType As ObservationType, ErrorCode As Integer)
        Me.New(ObservationTime, TagTID, StationName, ObsType, ErrorCode)
        Me.TagId = TagId
    End Sub

    ''' <summary>
    ''' Antenna and IdentKey are not set here and stay 0.
    ''' </summary>
    Private Sub New(ObservationTime As DateTime, TagTID As String, StationName As String, ObsType As ObservationType, ErrorCode As Integer)
        Me.ObservationDate = ObservationTime
        Me.RFIDTID = TagTID
        Me.StationName = StationName
        Me.ObsType = ObsType
        Me.ErrorCode = ErrorCode
    End Sub

    Public Property EPCData As String                              'Resource Unique ID
        Get
            Return mEPCData
        End Get
        Set(value As String)
            If value Is Nothing Then
                mEPCData = Nothing
                mTagId = Nothing
            Else
                ' TagId is passed as the parse result; because it is a property, VB writes the
                ' result back through the TagId setter after the call, and that setter is what
                ' fills mEPCData on success.
                Me.TagId = Nothing
                If Not EPCEncoding.TryParse(value, Me.TagId) Then       'sets EPCData and TagId
                    ' On a failed parse the text is kept as given, so TagAsString can still return
                    ' it.
                    mEPCData = value
                End If
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> Public Property TagId As EPCEncoding
        Get
            Return mTagId
        End Get
        Set(value As EPCEncoding)
            ' Any tag set here replaces EPCData with its binary string, so earlier text given to
            ' EPCData is overwritten.
            If value IsNot Nothing Then                             'sets EPCData and TagId
                mTagId = value
                mEPCData = mTagId.AsBinaryString
            Else
                mTagId = Nothing
                mEPCData = Nothing
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnore> Public ReadOnly Property ValveTag As VALVE128
        Get
            ' Nothing when there is no tag or the tag is of another encoding.
            Return TryCast(Me.TagId, VALVE128)
        End Get
    End Property

    <Xml.Serialization.XmlElement("TagId")> Protected Property XmlTagId As String
        Get
            Return mTagId.AsBinaryString()
        End Get
        Set(value As String)
            ' Assigns the field directly, bypassing the TagId setter, so mEPCData is not updated
            ' here.
            mTagId = Nothing
            EPCEncoding.TryParse(value, mTagId)
        End Set
    End Property

    Public ReadOnly Property TagAsString As String
        Get
            ' Prefers the parsed tag's TDS form and falls back to the raw text only when no tag
            ' was parsed.
            Return If(mTagId IsNot Nothing, mTagId.AsString_TDS_1_5_ENC, mEPCData)
        End Get
    End Property

    <Serializable()>
    Public Enum ObservationType As Integer
        Unknown = 0
        Initialize
        ScrewTorquePass
        ScrewTorqueFail
        FailedTag
        Visibility
        Kill
    End Enum

    ''' <summary>
    ''' Labels differ from member names, and Unknown falls to Case Else. Example: ScrewTorqueFail
    ''' gives "SerializeError", which SetObsType maps back to ScrewTorqueFail.
    ''' </summary>
    Public Shared Function ObservationTypeToString(ObsType As ObservationType) As String
        Select Case ObsType
            Case ObservationType.Initialize : Return "Initialize"
            Case ObservationType.ScrewTorquePass : Return "Serialize"
            Case ObservationType.ScrewTorqueFail : Return "SerializeError"
            Case ObservationType.FailedTag : Return "FailedCal"
            Case ObservationType.Visibility : Return "Visibility"
            Case ObservationType.Kill : Return "Kill"
            Case Else : Return "Undefined"
        End Select
    End Function

    Public ReadOnly Property ObsTypeAsString As String
        Get
            Return ObservationTypeToString(Me.ObsType)
        End Get
    End Property

    Public Sub SetObsType(value As String)
        ' Accepts the labels from ObservationTypeToString plus "Unknown"; any other text,
        ' including "Undefined", gives Unknown, so every type round-trips.
        Select Case value
            Case "Unknown" : Me.ObsType = ObservationType.Unknown
            Case "Initialize" : Me.ObsType = ObservationType.Initialize
            Case "Serialize" : Me.ObsType = ObservationType.ScrewTorquePass
            Case "SerializeError" : Me.ObsType = ObservationType.ScrewTorqueFail
            Case "FailedCal" : Me.ObsType = ObservationType.FailedTag
            Case "Visibility" : Me.ObsType = ObservationType.Visibility
            Case "Kill" : Me.ObsType = ObservationType.Kill
            Case Else : Me.ObsType = ObservationType.Unknown
        End Select
    End Sub

    ''' <summary>
    ''' Copies the fields directly instead of using the setters, so a raw, unparsed EPC string is
    ''' kept as is. The tag is duplicated through EPCEncoding.Clone.
    ''' </summary>
    Public Function Clone() As TagObservation
        Dim tagobsClass As TagObservation = New TagObservation()
        tagobsClass.IdentKey = Me.IdentKey
        tagobsClass.ObservationDate = Me.ObservationDate
        tagobsClass.mEPCData = Me.mEPCData
        tagobsClass.mTagId = If(Me.mTagId Is Nothing, Nothing, Me.mTagId.Clone)
        tagobsClass.Antenna = Me.Antenna
        tagobsClass.RFIDTID = Me.RFIDTID
        tagobsClass.StationName = Me.StationName
        tagobsClass.ObsType = Me.ObsType
        tagobsClass.ErrorCode = Me.ErrorCode
        Return tagobsClass
    End Function

    Public Overrides Function ToString() As String
        ' Shows the enum member name, for example "ScrewTorquePass", not the label that
        ' ObsTypeAsString gives.
        Return String.Format("Created={0}, TagId={1}, RFIDTID={2}, StationName={3}, ObsType={4}", Me.ObservationDate, Me.TagAsString, Me.RFIDTID, Me.StationName, Me.ObsType.ToString)
    End Function
End Class

Public Class TagSNLog
    Public rowid As Long
    Public MfrDate As DateTime
    ''' <summary>
    ''' UInt16 limits serial numbers to 0 through 65535.
    ''' </summary>
    Public SerialNumber As UInt16

    Public Sub New()
        'Do nothing
    End Sub

    Public Sub New(MfrDate As DateTime, SerialNumber As UInt16)
        Me.MfrDate = MfrDate
        Me.SerialNumber = SerialNumber
    End Sub

    ''' <summary>
    ''' A serial number read from the log stands for today.
    ''' </summary>
    Public Sub New(SerialNumber As UInt16)
        ' DateTime.Today has a midnight time part, so MfrDate carries only the date.
        Me.New(DateTime.Today, SerialNumber)
    End Sub
End Class
