Imports System.Data.SqlClient

Public Class ConfigPathsTests

    ''' <summary>
    ''' Sets every login field of both databases, then parses each built string with
    ''' SqlConnectionStringBuilder, so parts are checked by key and not by exact text.
    ''' </summary>
    <Fact>
    Public Sub ConnectionStringsFollowTheLoginSetting()
        Dim settings = App.Configuration
        settings.PrimaryServer = "localhost\GT"
        settings.PrimaryDatabase = "GalaxyTrack"
        ' The primary turns integrated security on while still holding a login, and the secondary
        ' turns it off, so both login branches are exercised.
        settings.PrimaryIntegratedSecurity = True
        settings.PrimaryUserName = "operator"
        settings.PrimaryPassword = "secret"
        settings.SecondaryServer = "localhost\BJ"
        settings.SecondaryDatabase = "Banjo"
        settings.SecondaryIntegratedSecurity = False
        settings.SecondaryUserName = "reader"
        settings.SecondaryPassword = "pw"

        Dim primary As New SqlConnectionStringBuilder(ConfigPaths.BuildPrimaryConnectionString())
        Assert.Equal("localhost\GT", primary.DataSource)
        Assert.Equal("GalaxyTrack", primary.InitialCatalog)
        Assert.True(primary.IntegratedSecurity)
        ' With integrated security the stored login is left out.
        Assert.Equal("", primary.UserID)
        Assert.Equal("", primary.Password)

        Dim secondary As New SqlConnectionStringBuilder(ConfigPaths.BuildSecondaryConnectionString())
        Assert.Equal("Banjo", secondary.InitialCatalog)
        Assert.False(secondary.IntegratedSecurity)
        Assert.Equal("reader", secondary.UserID)
        Assert.Equal("pw", secondary.Password)

        ' The settings' own connection-string properties must equal the builders' output for the
        ' same settings, so either can be read by callers.
        Assert.Equal(ConfigPaths.BuildPrimaryConnectionString(), settings.GalaxyTrackConnectionString)
        Assert.Equal(ConfigPaths.BuildSecondaryConnectionString(), settings.AltDatabaseConnectionString)
    End Sub

End Class
