' Stand-in for the maker's logging: NorthernApex.Logger and NorthernApex.NADebug, written from the
' calls in src/ (not the maker's code). Log lines go to System.Diagnostics.Trace through the log
' object that NADebug.StartLogging made active.
'
' NorthernApex.Logger is a namespace holding the module Logger, so that each form src uses works:
' "Imports NorthernApex" then Logger.Log(Logger.LogLevel.Error, ...); "Imports NorthernApex.Logger"
' then Log(LogLevel.Info, ...), LogWrite(...), Logger.Log(...) or Log.Write(...); and the full
' NorthernApex.Logger.Log(...).
Imports System.Globalization
Imports System.Text

Namespace NorthernApex.Logger

    ''' <summary>
    ''' Logging entry points. Log, Write and LogWrite are the same call under the three names that
    ''' src uses; Log() without arguments returns a writer, so that Log.Write(...) works too.
    ''' </summary>
    Public Module Logger

        ''' <summary>
        ''' Severity of a line, lowest first. Lvl_INF_INFO and Lvl_ERR_ERROR are the older names of
        ''' Info and Error and have the same values.
        ''' </summary>
        Public Enum LogLevel As Integer
            Debug = 0
            Info = 1
            [Error] = 3
            Lvl_INF_INFO = Info
            Lvl_ERR_ERROR = [Error]
        End Enum

        ''' <summary>
        ''' What Log() returns: a writer whose Write is Logger.Write.
        ''' </summary>
        Public NotInheritable Class LogWriter
            Friend Sub New()
            End Sub

            Public Sub Write(level As LogLevel, fmt As String, ParamArray args() As Object)
                Logger.Write(level, fmt, args)
            End Sub
        End Class

        Private ReadOnly sWriter As New LogWriter

        Public Function Log() As LogWriter
            Return sWriter
        End Function

        Public Sub Log(level As LogLevel, fmt As String, ParamArray args() As Object)
            Write(level, fmt, args)
        End Sub

        Public Sub LogWrite(level As LogLevel, fmt As String, ParamArray args() As Object)
            Write(level, fmt, args)
        End Sub

        ''' <summary>
        ''' Formats the line and hands it to the active log (NADebug.StartLogging); with no active
        ''' log (after NADebug.StopLogging) the line is dropped.
        ''' </summary>
        Public Sub Write(level As LogLevel, fmt As String, ParamArray args() As Object)
            Dim target As NALog = NADebug.ActiveLog
            If target Is Nothing OrElse Not target.Accepts(level) Then Return
            target.WriteLine(level, FormatMessage(fmt, args))
        End Sub

        ''' <summary>
        ''' String.Format that never throws: a missing or bad format keeps the text and appends the
        ''' arguments.
        ''' </summary>
        Friend Function FormatMessage(fmt As String, args() As Object) As String
            If fmt Is Nothing Then fmt = ""
            If args Is Nothing OrElse args.Length = 0 Then Return fmt
            Try
                If fmt.Length > 0 Then Return String.Format(CultureInfo.InvariantCulture, fmt, args)
            Catch ex As FormatException
            End Try
            Dim sb As New StringBuilder(fmt)
            For Each a As Object In args
                If sb.Length > 0 Then sb.Append(" ")
                sb.Append(If(a Is Nothing, "(null)", a.ToString()))
            Next
            Return sb.ToString()
        End Function

        Friend Function LevelName(level As LogLevel) As String
            Select Case level
                Case LogLevel.Debug : Return "DEBUG"
                Case LogLevel.Info : Return "INFO"
                Case LogLevel.Error : Return "ERROR"
                Case Else : Return CInt(level).ToString(CultureInfo.InvariantCulture)
            End Select
        End Function
    End Module

End Namespace

Namespace NorthernApex

    ''' <summary>
    ''' A log with a threshold: lines below its level are dropped, the others are written to
    ''' System.Diagnostics.Trace as "time [LEVEL] text".
    ''' </summary>
    Public Class NALog
        Private ReadOnly mLevel As Logger.LogLevel

        Public Sub New(level As Logger.LogLevel)
            mLevel = level
        End Sub

        Friend Function Accepts(level As Logger.LogLevel) As Boolean
            Return level >= mLevel
        End Function

        Friend Sub WriteLine(level As Logger.LogLevel, text As String)
            Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}",
                                          DateTime.Now, Logger.LevelName(level), text))
        End Sub
    End Class

    ''' <summary>
    ''' Chooses the active log. Until StartLogging is first called a log at Info is active;
    ''' StopLogging silences logging until the next StartLogging.
    ''' </summary>
    Public NotInheritable Class NADebug
        Private Shared sActive As NALog = New NALog(Logger.LogLevel.Info)

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property ActiveLog As NALog
            Get
                Return System.Threading.Volatile.Read(sActive)
            End Get
        End Property

        Public Shared Function CreateLog(level As Logger.LogLevel) As NALog
            Return New NALog(level)
        End Function

        Public Shared Sub StartLogging(log As NALog)
            System.Threading.Volatile.Write(sActive, log)
        End Sub

        Public Shared Sub StopLogging()
            System.Threading.Volatile.Write(sActive, Nothing)
        End Sub

        Public Shared Sub WriteLog(level As Logger.LogLevel, fmt As String, ParamArray args() As Object)
            Logger.Write(level, fmt, args)
        End Sub
    End Class

End Namespace
