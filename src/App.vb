Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The program's settings, loaded once from the settings file in ConfigPaths.GetConfigFilePath().
''' </summary>
Public Class App
    ''' <summary>
    ''' Holds the one shared settings object. It stays Nothing until Configuration is first read,
    ''' and every later read returns this same instance, so an edit made by any caller is seen by
    ''' all readers and by Save.
    ''' </summary>
    Private Shared mConfiguration As AppSettings

    Public Shared ReadOnly Property Configuration As AppSettings
        Get
            ' The settings load on the first access only. If Load throws, for example on a
            ' malformed file, the field stays Nothing and the next access tries to load again.
            If mConfiguration Is Nothing Then
                mConfiguration = AppSettings.Load()
            End If
            Return mConfiguration
        End Get
    End Property
End Class

''' <summary>
''' Every setting the program reads or writes, kept in one XML file.
''' </summary>
Public Class AppSettings
    ''' <summary>
    ''' Load and Save both join this name to the configuration folder, so the two always use the
    ''' same file.
    ''' </summary>
    Private Const SettingsFileName As String = "Settings.xml"

    ' GalaxyTrack (primary) and Banjo (secondary) databases
    Public Property PrimaryServer As String = ""
    Public Property PrimaryDatabase As String = ""
    Public Property PrimaryIntegratedSecurity As Boolean = True
    Public Property PrimaryUserName As String = ""
    Public Property PrimaryPassword As String = ""
    Public Property SecondaryServer As String = ""
    Public Property SecondaryDatabase As String = ""
    Public Property SecondaryIntegratedSecurity As Boolean = True
    Public Property SecondaryUserName As String = ""
    Public Property SecondaryPassword As String = ""
    Public Property DatabasePath As String
    Public Property AltDatabasePath As String

    ' Reader and tags
    Public Property ReaderName As String
    Public Property ComPort As Integer
    Public Property MoxyScreenCOM As String
    Public Property AntennaSettings As Integer
    Public Property ReaderReadPower As Integer
    Public Property ReaderWritePower As Integer
    Public Property ReaderTimeout As Double
    Public Property ReaderRetries As Decimal
    Public Property ReaderPort As Integer
    Public Property AutoReconnect As Boolean
    Public Property EthernetLengthPrefix As Boolean
    Public Property MfrCode As Byte
    Public Property StationId As Byte
    Public Property LastMfrDate As DateTime
    Public Property LastSerialNumber As UInt16

    ' General
    Public Property OptionsPassword As String = ""
    Public Property RequestTimeout As Double
    Public Property PingTimeout As Double
    Public Property RetryCount As Integer
    ''' <summary>
    ''' The poll interval defaults to 1, while the numeric settings without an initializer default
    ''' to 0. XmlSerializer builds the object with its parameterless constructor, so these initial
    ''' values remain for any element missing from the file.
    ''' </summary>
    Public Property PollInterval As Double = 1
    Public Property ReportTime As Double
    Public Property PrintPageBufferSize As Byte
    Public Property PrintTimeout As Double
    Public Property PrinterPluginLogging As Boolean
    Public Property LogLevel As NorthernApex.Logger.LogLevel
    Public Property Language As String
    Public Property XmlTemplatePath As String
    Public Property XmlOutputPath As String

    ''' <summary>
    ''' Read-only properties are not written by XmlSerializer, so the built connection strings never
    ''' appear in the settings file.
    ''' </summary>
    Public ReadOnly Property GalaxyTrackConnectionString As String
        Get
            Return ConfigPaths.BuildPrimaryConnectionString()
        End Get
    End Property

    Public ReadOnly Property AltDatabaseConnectionString As String
        Get
            Return ConfigPaths.BuildSecondaryConnectionString()
        End Get
    End Property

    Private Shared ReadOnly Property SettingsFilePath As String
        Get
            Return Path.Combine(ConfigPaths.GetConfigFilePath(), SettingsFileName)
        End Get
    End Property

    ''' <summary>
    ''' Reads the settings file; a missing file gives the defaults.
    ''' </summary>
    Friend Shared Function Load() As AppSettings
        ' A missing file is not created here; it first appears when Save succeeds.
        If Not File.Exists(SettingsFilePath) Then
            Return New AppSettings()
        End If
        ' A file that does not parse makes Deserialize throw, and the exception reaches the caller
        ' of Configuration.
        Using reader As New StreamReader(SettingsFilePath)
            Return CType(New XmlSerializer(GetType(AppSettings)).Deserialize(reader), AppSettings)
        End Using
    End Function

    Public Function Save() As Boolean
        Try
            ' Creating the folder does nothing if it already exists, and it lets the first save
            ' succeed on a new machine.
            Directory.CreateDirectory(ConfigPaths.GetConfigFilePath())
            Using writer As New StreamWriter(SettingsFilePath)
                Call New XmlSerializer(GetType(AppSettings)).Serialize(writer, Me)
            End Using
            ' True is returned only after the writer has been disposed, so the file has been
            ' flushed and closed.
            Return True
        Catch ex As Exception
            NorthernApex.Logger.Log(NorthernApex.Logger.LogLevel.Error, "Saving the settings failed: {0}", ex.Message)
            Return False
        End Try
    End Function
End Class
