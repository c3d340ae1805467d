' Stand-in for the maker's NorthernApex.Threading.ThreadManager, written from the calls in src/
' (not the maker's code): a base class that runs ThreadMain on its own background thread.
Imports System.Threading

Namespace NorthernApex.Threading

    Public MustInherit Class ThreadManager

        Private ReadOnly mStopEvent As New ManualResetEvent(False)
        Private ReadOnly mLock As New Object
        Private mThread As Thread

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' The thread's name; also prefixed to LogMessage lines.
        ''' </summary>
        Public Overridable ReadOnly Property Name As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        ''' <summary>
        ''' Set by Stop; ThreadMain waits on it and returns once it is set.
        ''' </summary>
        Protected ReadOnly Property StopEvent As ManualResetEvent
            Get
                Return mStopEvent
            End Get
        End Property

        Public ReadOnly Property IsRunning As Boolean
            Get
                SyncLock mLock
                    Return mThread IsNot Nothing AndAlso mThread.IsAlive
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' The thread's work; it should return soon after StopEvent is set.
        ''' </summary>
        Protected MustOverride Sub ThreadMain()

        ''' <summary>
        ''' Starts ThreadMain on a new background thread, unless it is already running.
        ''' </summary>
        Public Sub Start()
            SyncLock mLock
                If mThread IsNot Nothing AndAlso mThread.IsAlive Then Return
                mStopEvent.Reset()
                mThread = New Thread(AddressOf Run)
                mThread.IsBackground = True
                mThread.Name = Me.Name
                mThread.Start()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Sets StopEvent and waits up to timeout_ms for the thread to end. True when it ended (or
        ''' never ran); called from the thread itself it only sets the event and returns True.
        ''' </summary>
        Public Function [Stop](timeout_ms As Integer) As Boolean
            Dim t As Thread
            SyncLock mLock
                t = mThread
            End SyncLock
            mStopEvent.Set()
            If t Is Nothing Then Return True
            If t Is Thread.CurrentThread Then Return True
            Dim ended As Boolean = t.Join(timeout_ms)
            If ended Then
                SyncLock mLock
                    If mThread Is t Then mThread = Nothing
                End SyncLock
            End If
            Return ended
        End Function

        Private Sub Run()
            Try
                ThreadMain()
            Catch ex As ThreadAbortException
            Catch ex As Exception
                LogMessage(Logger.LogLevel.Error, "ThreadMain ended by an exception: {0}", ex)
            End Try
        End Sub

        Protected Function WaitForEvent(handle As WaitHandle, timeout_ms As Integer, exitContext As Boolean) As Boolean
            Return handle.WaitOne(timeout_ms, exitContext)
        End Function

        Protected Sub LogMessage(level As Logger.LogLevel, fmt As String, ParamArray args() As Object)
            Logger.Write(level, "{0}: {1}", Me.Name, Logger.FormatMessage(fmt, args))
        End Sub

        ''' <summary>
        ''' Stops each manager that is not Nothing, each with the same timeout.
        ''' </summary>
        Public Shared Sub DisposeOfThreadManagerArray(timeout_ms As Integer, ParamArray managers() As ThreadManager)
            If managers Is Nothing Then Return
            For Each m As ThreadManager In managers
                If m IsNot Nothing Then m.Stop(timeout_ms)
            Next
        End Sub

    End Class

End Namespace
