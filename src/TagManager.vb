''' <summary>
''' Hands out successive VALVE128 tag identifiers, each built from a manufacture date and a 16-bit
''' serial number plus the filter, valve number, manufacturer code and station id. The last date and
''' serial number are held in fields and mirrored into App.Configuration, which is saved each time a
''' tag is taken with GetNextTag. PeekNextTag builds the same tag without storing anything. When the
''' day changes, Build asks the SerialNumberStore for the base serial number and falls back to
''' &amp;H100. The single shared instance is reached through Current.
''' </summary>
Public Class TagManager
    Protected mFilterValue As NorthernApex.Banjo.VALVE128.FilterValues
    Protected mValveNumber As String
    Protected mMfrCode As Byte
    Protected mStationId As Byte
    Protected mLastMfrDate As DateTime
    Protected mLastSerialNumber As UInt16
    Protected mSNStore As SerialNumberStore
    Protected mTagSN As TagSNLog

    ''' <summary>
    ''' Created lazily by Current. The constructor opens the database store, so the first access
    ''' needs a working connection.
    ''' </summary>
    Private Shared mCurrent As TagManager

    ''' <summary>
    ''' The one tag manager the program uses, created on first use.
    ''' </summary>
    Public Shared ReadOnly Property Current As TagManager
        Get
            If mCurrent Is Nothing Then
                mCurrent = New TagManager()
            End If
            Return mCurrent
        End Get
    End Property

    Public Property MaxImageQueueSize As Byte

    Public Sub New()
        mSNStore = New SerialNumberStore(GetConfigFilePath())
        mSNStore.Open()
        ' If the store returns no serial number, a starting record of &H100 for today is written
        ' to the table.
        If (Not mSNStore.GetLastSN(DateTime.Today.Date, mTagSN)) Then
            mTagSN = New TagSNLog(DateTime.Today.Date, &H100)
            mSNStore.StoreNewSN(mTagSN)
        End If
        mFilterValue = NorthernApex.Banjo.VALVE128.FilterValues.SingleBarcode
        mValveNumber = ""
        mMfrCode = App.Configuration.MfrCode
        mStationId = App.Configuration.StationId
        ' The last date and serial number come from configuration, not from mTagSN, so numbering
        ' resumes after the last tag saved by GetNextTag.
        mLastMfrDate = App.Configuration.LastMfrDate
        mLastSerialNumber = App.Configuration.LastSerialNumber
    End Sub
    Public Property ValveNumber() As String
        Get
            Return mValveNumber
        End Get
        Set(value As String)
            mValveNumber = value
        End Set
    End Property

    Public ReadOnly Property SerialNumberLimitReached As Boolean
        Get
            ' Once the last issued serial is &HFFFF, Build throws instead of producing another
            ' tag, unless a new day resets the base.
            Return (mLastSerialNumber = &HFFFF)
        End Get
    End Property
    Public Property StationId() As Byte
        Get
            Return mStationId
        End Get
        Set(value As Byte)
            ' A zero is silently ignored, which leaves the previous station id in place.
            If (IsValidStationId(value)) Then
                mStationId = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' A station id of 0 means none was set.
    ''' </summary>
    Protected Function IsValidStationId(value As Byte) As Boolean
        Return value <> 0
    End Function
    Public Function PeekNextTag() As NorthernApex.Banjo.VALVE128
        Return GetNextTagId(False)
    End Function
    Public Function GetNextTag() As NorthernApex.Banjo.VALVE128
        Return GetNextTagId(True)
    End Function

    Protected Function GetNextTagId(ByVal Advance As Boolean) As NorthernApex.Banjo.VALVE128
        Try
            Dim CurMfrDate As DateTime = mLastMfrDate
            Dim CurSerialNumber As UInt16 = mLastSerialNumber
            Dim NextTag As NorthernApex.Banjo.VALVE128 = Build(CurMfrDate, CurSerialNumber)
            ' Only an advancing call writes the new date and serial to the fields and to
            ' configuration. Repeated PeekNextTag calls therefore return the same tag until
            ' GetNextTag is called.
            If (Advance) Then
                If NextTag IsNot Nothing Then
                    mLastMfrDate = CurMfrDate
                    App.Configuration.LastMfrDate = mLastMfrDate
                    mLastSerialNumber = CurSerialNumber
                    App.Configuration.LastSerialNumber = mLastSerialNumber
                    App.Configuration.Save()
                End If
            End If


            Return NextTag
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Protected Function Build(ByRef CurMfrDateTime As DateTime, ByRef CurSerialNumber As UInt16) As NorthernApex.Banjo.VALVE128
        CurMfrDateTime = mLastMfrDate
        CurSerialNumber = mLastSerialNumber
        ' On a new day the last saved serial number no longer applies. The store's value becomes
        ' the base, or &H100 when the store has none, so the first tag of such a day is then &H101
        ' (257).
        If (DateTime.Compare(DateTime.Today.Date, CurMfrDateTime.Date) <> 0) Then 'new date
            Dim LastSN As TagSNLog = Nothing
            If (Not mSNStore.GetLastSN(DateTime.Today.Date, LastSN)) Then
                LastSN = New TagSNLog(DateTime.Today.Date, &H100)
            End If

            CurMfrDateTime = LastSN.MfrDate
            CurSerialNumber = LastSN.SerialNumber
        End If
        If CurSerialNumber = &HFFFF Then
            Throw New Exception("Cannot increment serial number above 0xFFFF")
        End If
        ' On the same day, a last serial of &H1234 gives &H1235 here. The fields change only
        ' later, in GetNextTagId.
        CurSerialNumber += 1

        Return New NorthernApex.Banjo.VALVE128(mFilterValue,
                                     mValveNumber,
                                     mMfrCode,
                                     mStationId,
                                     CurMfrDateTime.Date,
                                     CurSerialNumber)

    End Function
End Class
