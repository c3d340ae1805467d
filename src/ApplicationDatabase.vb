Imports System.Data.SqlClient

''' <summary>
''' The GalaxyTrack (primary) database as the options form's credential step uses it.
''' </summary>
Friend Module ApplicationDatabase
    ''' <summary>
    ''' Opens a connection on the primary connection string; a failure throws its SqlException.
    ''' </summary>
    Public Function GetDatabaseConnection() As SqlConnection
        Dim conn As New SqlConnection(ConfigPaths.BuildPrimaryConnectionString())
        conn.Open()
        Return conn
    End Function
End Module

Friend Module SystemInformationManager
    ''' <summary>
    ''' Stores the new options password once the database has been reached.
    ''' </summary>
    Public Sub InitializeSystemVariable(connection As SqlConnection, password As String)
        App.Configuration.OptionsPassword = password
        App.Configuration.Save()
    End Sub
End Module

Friend Module LocationManager
    ''' <summary>
    ''' Takes the server and database of the open connection as the primary location.
    ''' </summary>
    Public Sub InitializeCurrentLocation(connection As SqlConnection)
        App.Configuration.PrimaryServer = connection.DataSource
        App.Configuration.PrimaryDatabase = connection.Database
        App.Configuration.Save()
    End Sub
End Module

Friend Module LogonCredentialsManager
    ''' <summary>
    ''' Takes the login of the open connection as the primary login.
    ''' </summary>
    Public Sub InitializeLogonCredentials(connection As SqlConnection)
        Dim builder As New SqlConnectionStringBuilder(connection.ConnectionString)
        App.Configuration.PrimaryIntegratedSecurity = builder.IntegratedSecurity
        App.Configuration.PrimaryUserName = builder.UserID
        App.Configuration.Save()
    End Sub
End Module

Namespace Helpers
    Friend Module ErrorDecoder
        Public Function DecodeGeneralException(ex As Exception) As String
            Return ex.Message
        End Function
    End Module
End Namespace

''' <summary>
''' A start-up splash window; CloseForm closes any that is open.
''' </summary>
Public Class uiSplashScreen
    Inherits Form

    Public Shared Sub CloseForm()
        For Each splash As uiSplashScreen In Application.OpenForms.OfType(Of uiSplashScreen)().ToList()
            splash.Close()
        Next
    End Sub
End Class
