' Provides shared SQL Server access for looking up a Banjo job by number and for recording RFID
' tag observations, plus connection checks that track two database services. Every public
' operation opens its own connection, runs one parameterised command and reports the outcome in a
' result object rather than throwing. TryOpenConnection and OpenConnectionAsync are the common
' path: each attempt updates the matching shared ServiceStatus, and SetStatusFromConnection raises
' DBConnectionStateChange only when the Open/Closed state actually changes. IsServiceRunning reads
' those statuses, so it reflects the most recent connection attempt for each service.
Imports System.Data.SqlClient
Imports System.Threading
Imports App.Holders
Imports NorthernApex.Banjo
Imports NorthernApex.Logger

Partial Public Class DBManager
    ''' <summary>
    ''' These names are given to the two ServiceStatus objects and are also the keys
    ''' IsServiceRunning matches on.
    ''' </summary>
    Public Const GalaxyTrackDB_ServiceName = "GlxyTrk DB"
    Public Const BanjoDB_ServiceName = "Banjo DB"

    ''' <summary>
    ''' Handlers receive the ServiceStatus object itself, so they see its State and ErrMsg after the
    ''' update.
    ''' </summary>
    Public Shared Event DBConnectionStateChange As ServiceStateChangedDelegate
    Private Shared GalaxyTrack_Db_Status As New ServiceStatus(GalaxyTrackDB_ServiceName)
    Private Shared BanjoDBStatus As New ServiceStatus(BanjoDB_ServiceName)

    Public Shared Function LookupBanjoJobByJobNo(JobNo As String) As BanjoJob
        Dim sw = Stopwatch.StartNew()
        ' Result starts with a resource-defined code and message, which stay in place unless
        ' LookupJob overwrites them.
        Dim Result As New BanjoJob(CType(ResourceReader.ReadInt(144), ErrorCode), StringResources.GetString(1111))
        Using conn As New SqlConnection(ConfigPaths.BuildSecondaryConnectionString())
            Dim ErrMsg As String = ""
            If TryOpenConnection(conn, ErrMsg) Then
                LookupJob(conn, JobNo, Result)
            Else
                Result.SetError(CType(ResourceReader.ReadInt(148), ErrorCode), StringResources.GetString(1142))
            End If
        End Using
        ' The elapsed time is logged after both success and failure, and it includes the time
        ' spent opening the connection.
        sw.Stop()
        Call Log(CType(ResourceReader.ReadInt(152), LogLevel), StringResources.GetString(1213), New Object() {JobNo, sw.ElapsedMilliseconds.ToString()})
        Return Result
    End Function

    Public Shared Function LogTagObservation(TagObs As TagObservation) As DBResponse
        Dim sw = Stopwatch.StartNew()
        Dim Result As New DBResponse(CType(ResourceReader.ReadInt(168), ErrorCode), StringResources.GetString(1111))
        Using conn As New SqlConnection(ConfigPaths.BuildPrimaryConnectionString())
            Dim ErrMsg As String = ""
            If TryOpenConnection(conn, ErrMsg) Then
                ' Success requires InsertTagObservation to report exactly one affected row; any
                ' other count leaves the result with an error.
                If InsertTagObservation(conn, TagObs) Then
                    Result.ClearError()
                Else
                    Result.SetError(CType(ResourceReader.ReadInt(172), ErrorCode), StringResources.GetString(1282))
                End If
            Else
                Result.SetError(CType(ResourceReader.ReadInt(176), ErrorCode), StringResources.GetString(1347))
            End If
        End Using
        sw.Stop()
        Call Log(CType(ResourceReader.ReadInt(180), LogLevel), StringResources.GetString(1416), New Object() {TagObs.ToString(), sw.ElapsedMilliseconds.ToString()})
        Return Result
    End Function

    ''' <summary>
    ''' Reads the job's order, parent part and quantity into Result, or sets its error when no job has
    ''' that number.
    ''' </summary>
    Private Shared Sub LookupJob(conn As SqlConnection, JobNo As String, Result As BanjoJob)
        Using cmd As New SqlCommand("select JobOrder, fparent, fquantity from BanjoJob where JobOrder = @JobNo", conn)
            ' A Nothing job number is sent as an empty string rather than as a null parameter.
            cmd.Parameters.AddWithValue("@JobNo", If(JobNo, ""))
            Using rdr As SqlDataReader = cmd.ExecuteReader()
                ' Only the first matching row is read, and any further rows are ignored.
                If rdr.Read() Then
                    Result.JobOrder = CStr(rdr("JobOrder"))
                    Result.fparent = CStr(rdr("fparent"))
                    Result.fquantity = CDbl(rdr("fquantity"))
                    Result.ClearError()
                Else
                    Result.SetError(ErrorCode.OrderDoesNotExist, String.Format("Job {0} does not exist.", JobNo))
                End If
            End Using
        End Using
    End Sub

    Private Shared Function InsertTagObservation(conn As SqlConnection, TagObs As TagObservation) As Boolean
        Using cmd As New SqlCommand("insert into TagObservation (ObservationDate, EPCData, RFIDTID, Antenna, StationName, ObsType, ErrorCode) values (@ObservationDate, @EPCData, @RFIDTID, @Antenna, @StationName, @ObsType, @ErrorCode)", conn)
            cmd.Parameters.AddWithValue("@ObservationDate", TagObs.ObservationDate)
            ' CObj gives If() a common Object type, which lets a Nothing reference field become
            ' DBNull.Value, a SQL NULL, instead of an unset parameter.
            cmd.Parameters.AddWithValue("@EPCData", If(CObj(TagObs.EPCData), DBNull.Value))
            cmd.Parameters.AddWithValue("@RFIDTID", If(CObj(TagObs.RFIDTID), DBNull.Value))
            cmd.Parameters.AddWithValue("@Antenna", TagObs.Antenna)
            cmd.Parameters.AddWithValue("@StationName", If(CObj(TagObs.StationName), DBNull.Value))
            ' ObsType is stored as text rather than as its underlying value, while Antenna and
            ' ErrorCode are passed unchanged.
            cmd.Parameters.AddWithValue("@ObsType", TagObs.ObsTypeAsString)
            cmd.Parameters.AddWithValue("@ErrorCode", TagObs.ErrorCode)
            Return cmd.ExecuteNonQuery() = 1
        End Using
    End Function

    ''' <summary>
    ''' The connection is disposed right after the open attempt, so this only probes reachability
    ''' and updates the service status as a side effect.
    ''' </summary>
    Friend Shared Async Function CheckConnectionAsync(ConnectionString As String, cancellationToken As CancellationToken) As Task(Of Boolean)
        Dim Result As Boolean = False
        Using conn As New SqlConnection(ConnectionString)
            Result = Await OpenConnectionAsync(conn, cancellationToken)
        End Using
        Return Result
    End Function

    Friend Shared Async Function OpenConnectionAsync(conn As SqlConnection, cancellationToken As CancellationToken) As Task(Of Boolean)
        Dim Result As Boolean = False
        Dim ErrMsg As String = Nothing
        Try
            ' A cancelled token surfaces as an exception, so cancellation is caught below and
            ' reported as False, just like a failed open.
            Await conn.OpenAsync(cancellationToken)
            Result = conn.State = ConnectionState.Open
        Catch ex As Exception
            Result = False
            ErrMsg = ex.Message
            Call Log(CType(ResourceReader.ReadInt(8436), LogLevel), StringResources.GetString(15555), New Object() {ex.Message})
        End Try
        ' The status is updated only when the connection string exactly equals one of the two
        ' configured strings; any other string leaves both statuses unchanged.
        Dim cs As String = conn.ConnectionString
        If cs = App.Configuration.GalaxyTrackConnectionString Then
            ' On success ErrMsg is still Nothing here, so a successful async open clears the
            ' stored error message.
            SetStatusFromConnection(GalaxyTrack_Db_Status, Result, ErrMsg)
        ElseIf cs = App.Configuration.AltDatabaseConnectionString Then
            SetStatusFromConnection(BanjoDBStatus, Result, ErrMsg)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Synchronous counterpart of CheckConnectionAsync; the empty ErrMsg becomes the stored message
    ''' when the open succeeds.
    ''' </summary>
    Friend Shared Function TestConnection(ConnectionString As String) As Boolean
        Dim Result As Boolean = False
        Using conn As New SqlConnection(ConnectionString)
            Dim ErrMsg As String = ""
            Result = TryOpenConnection(conn, ErrMsg)
        End Using
        Return Result
    End Function

    Private Shared Sub SetStatusFromConnection(SS As ServiceStatus, isOpen As Boolean, ErrMsg As String)
        ' The Unknown initial value is always replaced, because isOpen selects either Open or
        ' Closed.
        Dim newState = ServiceStatus.ServiceState.Unknown
        SS.ErrMsg = ErrMsg

        If isOpen Then
            newState = ServiceStatus.ServiceState.Open
        Else
            newState = ServiceStatus.ServiceState.Closed
        End If

        ' The event fires only on an Open/Closed transition, so repeated failures do not
        ' re-raise it, but ErrMsg above is still overwritten on every call.
        If Not (SS.State = newState) Then
            SS.State = newState
            RaiseEvent DBConnectionStateChange(SS)
        End If
    End Sub

    ''' <summary>
    ''' ErrMsg is written only on failure, so on success the caller's value is passed unchanged into
    ''' the status.
    ''' </summary>
    Friend Shared Function TryOpenConnection(conn As SqlConnection, Optional ByRef ErrMsg As String = "") As Boolean
        Dim Result As Boolean = False
        Try
            conn.Open()
            Result = conn.State = ConnectionState.Open
        Catch ex As Exception
            Result = False
            ErrMsg = ex.Message
            Call Log(CType(ResourceReader.ReadInt(356), LogLevel), StringResources.GetString(3609), New Object() {ex.Message})
        End Try
        ' Example: a failed open whose string equals GalaxyTrackConnectionString sets that status
        ' to Closed and raises the event only if it was not already Closed.
        Dim cs As String = conn.ConnectionString
        If cs = App.Configuration.GalaxyTrackConnectionString Then
            SetStatusFromConnection(GalaxyTrack_Db_Status, Result, ErrMsg)
        ElseIf cs = App.Configuration.AltDatabaseConnectionString Then
            SetStatusFromConnection(BanjoDBStatus, Result, ErrMsg)
        End If
        Return Result
    End Function

    Friend Shared Function IsServiceRunning(serviceName As String) As Boolean
        Select Case serviceName
            Case GalaxyTrackDB_ServiceName
                Return GalaxyTrack_Db_Status.State = ServiceStatus.ServiceState.Open
            Case BanjoDB_ServiceName
                Return BanjoDBStatus.State = ServiceStatus.ServiceState.Open
            ' Unrecognised service names are reported as running, so only the two tracked
            ' databases can return False.
            Case Else
                Return True
        End Select
    End Function
End Class
