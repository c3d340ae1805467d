Imports System.Reflection
Imports System.Threading

Public Class DBManagerTests

    ''' <summary>
    ''' Points both connections at closed ports on this machine, where no SQL Server answers.
    ''' </summary>
    Private Shared Sub UseUnreachableDatabases()
        With App.Configuration
            .PrimaryServer = ClosingServer.Address
            .PrimaryDatabase = "GalaxyTrack"
            .PrimaryIntegratedSecurity = False
            .PrimaryUserName = "sa"
            .PrimaryPassword = "x"
            .SecondaryServer = ClosingServer.Address
            .SecondaryDatabase = "Banjo"
            .SecondaryIntegratedSecurity = False
            .SecondaryUserName = "sa"
            .SecondaryPassword = "x"
        End With
    End Sub

    ''' <summary>
    ''' Sets both services back to Unknown, as at the program's start, runs the action and returns the
    ''' state changes that DBManager raised meanwhile.
    ''' </summary>
    Private Shared Function ChangesDuring(action As Action) As List(Of String)
        For Each field As String In {"GalaxyTrack_Db_Status", "BanjoDBStatus"}
            CType(GetType(DBManager).GetField(field, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), ServiceStatus).State = ServiceStatus.ServiceState.Unknown
        Next
        Dim changes As New List(Of String)
        Dim handler As ServiceStateChangedDelegate = Sub(status) changes.Add(status.ServiceName & "=" & status.State.ToString())
        AddHandler DBManager.DBConnectionStateChange, handler
        Try
            action()
        Finally
            RemoveHandler DBManager.DBConnectionStateChange, handler
        End Try
        Return changes
    End Function

    <Fact>
    Public Sub ALookupWithoutItsDatabaseFindsNoJob()
        UseUnreachableDatabases()
        Dim job As BanjoJob = Nothing
        ' The lookup tries the Banjo database, which reports itself closed.
        Assert.Equal({DBManager.BanjoDB_ServiceName & "=Closed"}, ChangesDuring(Sub() job = DBManager.LookupBanjoJobByJobNo("J1001")))
        Assert.Null(job.JobOrder)
        Assert.Null(job.fparent)
        Assert.Equal(0.0, job.fquantity)
    End Sub

    <Fact>
    Public Sub ConnectionChecksReportEachServiceChangeOnce()
        UseUnreachableDatabases()
        Dim changes As List(Of String) = ChangesDuring(Sub()
                                                           For attempt As Integer = 1 To 2
                                                               Assert.False(DBManager.TestConnection(App.Configuration.GalaxyTrackConnectionString))
                                                               Assert.False(DBManager.CheckConnectionAsync(App.Configuration.AltDatabaseConnectionString, CancellationToken.None).Result)
                                                           Next
                                                       End Sub)
        ' Each service went to Closed once, and the repeated failures raised nothing more.
        Assert.Equal({DBManager.GalaxyTrackDB_ServiceName & "=Closed", DBManager.BanjoDB_ServiceName & "=Closed"}, changes)
        Assert.False(DBManager.IsServiceRunning(DBManager.GalaxyTrackDB_ServiceName))
        Assert.False(DBManager.IsServiceRunning(DBManager.BanjoDB_ServiceName))

        ' A connection string that is not configured updates no status.
        Assert.Empty(ChangesDuring(Sub() Assert.False(DBManager.TestConnection("Data Source=" & ClosingServer.Address & ";User ID=u;Password=p"))))
    End Sub

    <Fact>
    Public Sub OnlyCodesAboveSuccessAreLookupErrors()
        Dim job As New BanjoJob(ErrorCode.OrderDoesNotExist, "Job J1 does not exist.")
        Assert.True(job.IsError)
        Dim copy As New BanjoJob(job)
        Assert.False(copy.IsError)
        Assert.Equal("", copy.ErrMsg)
        job.ClearError()
        Assert.False(job.IsError)
        Assert.False(New BanjoJob("J1", "BV-200", 12).IsError)
        Assert.Equal("2Dortatec.DB.NoResponse(late)", New DBResponse(ErrorCode.NoResponse, "late").ToString())
    End Sub

End Class
