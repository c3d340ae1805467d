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

    <Fact>
    Public Sub ALookupWithoutItsDatabaseFindsNoJob()
        UseUnreachableDatabases()
        Dim job As BanjoJob = DBManager.LookupBanjoJobByJobNo("J1001")
        Assert.Null(job.JobOrder)
        Assert.Null(job.fparent)
        Assert.Equal(0.0, job.fquantity)
    End Sub

    <Fact>
    Public Sub ConnectionChecksReportEachServiceChangeOnce()
        UseUnreachableDatabases()
        Dim changes As New List(Of String)
        Dim handler As ServiceStateChangedDelegate = Sub(status) changes.Add(status.ServiceName & "=" & status.State.ToString())
        AddHandler DBManager.DBConnectionStateChange, handler
        Try
            For attempt As Integer = 1 To 2
                Assert.False(DBManager.TestConnection(App.Configuration.GalaxyTrackConnectionString))
                Assert.False(DBManager.CheckConnectionAsync(App.Configuration.AltDatabaseConnectionString, CancellationToken.None).Result)
            Next
            ' Each service went to Closed once at most (an earlier test may have got there first), and
            ' the repeated failures raised nothing more.
            Dim expected As String() = {DBManager.GalaxyTrackDB_ServiceName & "=Closed", DBManager.BanjoDB_ServiceName & "=Closed"}
            Assert.All(changes, Sub(change) Assert.Contains(change, expected))
            Assert.Equal(changes.Count, changes.Distinct().Count())
            Assert.False(DBManager.IsServiceRunning(DBManager.GalaxyTrackDB_ServiceName))
            Assert.False(DBManager.IsServiceRunning(DBManager.BanjoDB_ServiceName))

            ' A connection string that is not configured updates no status.
            Dim count As Integer = changes.Count
            Assert.False(DBManager.TestConnection("Data Source=" & ClosingServer.Address & ";User ID=u;Password=p"))
            Assert.Equal(count, changes.Count)
        Finally
            RemoveHandler DBManager.DBConnectionStateChange, handler
        End Try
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
