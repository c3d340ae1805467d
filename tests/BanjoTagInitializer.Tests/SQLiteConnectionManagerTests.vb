Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Threading

''' <summary>
''' Exercises SQLiteConnectionManager through TestStore, an empty subclass, on real SQLite files.
''' Each test names a new file in the temp folder with a GUID, so runs never share data, and closes
''' the store in a Finally block. The tests cover opening and closing, running commands and queries,
''' failures that are logged and reported as 0 or -1 rather than thrown, a write that outlasts
''' another connection's lock, and helpers that read nulls as defaults and write doubles the same in
''' any culture.
''' </summary>
Public Class SQLiteConnectionManagerTests

    Private Class TestStore
        Inherits SQLiteConnectionManager
    End Class

    <Fact>
    Public Sub CommandsRunOnARealFile()
        ' The file does not exist yet, and since FailIfMissing is not set, SQLite creates it on
        ' open.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db3")
        Dim store As New TestStore()
        store.OpenDatabase("Data Source=" & file)
        Try
            Assert.True(store.IsOpen)
            store.ExecuteNonQuery("create table SN (MfrDate text, SerialNumber integer)")
            ' AsValueString builds the SQL literals; the date goes in as yyyy-MM-dd text, which is
            ' why the later where clause can match it as a string.
            Assert.Equal(1, store.ExecuteNonQuery("insert into SN values (" & SQLiteConnectionManager.AsValueString(#2026-12-16#, "yyyy-MM-dd", False) & ", " & SQLiteConnectionManager.AsValueString(257) & ")"))
            Assert.Equal(1, store.GetTableRows("SN"))
            ' SQLite hands back integers as 64-bit values, so the result is compared as 257L.
            Assert.Equal(257L, CLng(store.ExecuteSingleItemQuery("select SerialNumber from SN where MfrDate = '2026-12-16'")))
            ' The data reader is disposed before the next command runs on the same connection.
            Using reader = store.ExecuteQuery("select MfrDate from SN")
                Assert.True(reader.Read())
                Assert.Equal("2026-12-16", reader.GetString(0))
            End Using
            ' Failures are logged, not thrown: a bad command affects no row and a bad count is -1.
            Assert.Equal(0, store.ExecuteNonQuery("insert into Missing values (1)"))
            ' A count of -1 tells a failure apart from the 0 that an empty table would give.
            Assert.Equal(-1, store.ExecuteCountQuery("select count(*) from Missing"))
        Finally
            store.CloseDatabase()
        End Try
        ' This is checked after the Finally block, to show that CloseDatabase leaves the store
        ' closed.
        Assert.False(store.IsOpen)
    End Sub

    <Fact>
    Public Sub OpeningAnInvalidConnectionLeavesItClosed()
        Dim store As New TestStore()
        ' The GUID folder does not exist and FailIfMissing=True stops SQLite from creating the
        ' file, so the open fails; the test passing at all shows the failure is swallowed rather
        ' than thrown.
        store.OpenDatabase("Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "no", "such.db3") & ";FailIfMissing=True")
        Assert.False(store.IsOpen)
    End Sub

    <Fact>
    Public Sub AWriteWaitsOutAnotherConnectionsLockAndRunsOnce()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db3")
        Dim store As New TestStore()
        ' A busy database fails a command after one second instead of thirty.
        store.OpenDatabase("Data Source=" & file & ";Default Timeout=1")
        Try
            store.ExecuteNonQuery("create table SN (SerialNumber integer)")
            Dim locked As New ManualResetEventSlim()
            ' The second connection holds an exclusive lock for 1500 ms, longer than the
            ' one-second busy timeout, so the insert's first attempt must fail busy; a result of 1
            ' and a single row show the manager retried after the commit without inserting twice.
            Dim locker As Task = Task.Run(Sub()
                                              Using other As New SQLiteConnection("Data Source=" & file)
                                                  other.Open()
                                                  Using cmd As SQLiteCommand = other.CreateCommand()
                                                      cmd.CommandText = "begin exclusive"
                                                      cmd.ExecuteNonQuery()
                                                      locked.Set()
                                                      Thread.Sleep(1500)
                                                      cmd.CommandText = "commit"
                                                      cmd.ExecuteNonQuery()
                                                  End Using
                                              End Using
                                          End Sub)
            ' Waiting on locked makes sure the insert starts only while the lock is held.
            Assert.True(locked.Wait(5000))
            ' The insert runs on its own task, so a write that never completes fails the 15-second
            ' wait instead of hanging the test.
            Dim write As Task(Of Integer) = Task.Run(Function() store.ExecuteNonQuery("insert into SN values (1)"))
            Assert.True(write.Wait(15000))
            Assert.Equal(1, write.Result)
            Assert.Equal(1, store.GetTableRows("SN"))
            ' Waiting for locker ensures the second connection is closed before the store is.
            locker.Wait()
        Finally
            store.CloseDatabase()
        End Try
    End Sub

    <Fact>
    Public Sub NullsReadAsTheDefaultAndDoublesWriteTheSameInEveryCulture()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db3")
        Dim store As New TestStore()
        store.OpenDatabase("Data Source=" & file)
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' "select null" returns DBNull, so each Get*Value helper must fall back to the default
            ' it is given.
            Dim nullValue As Object = store.ExecuteSingleItemQuery("select null")
            Assert.Equal(-1, SQLiteConnectionManager.GetIntegerValue(nullValue, -1))
            Assert.Equal("none", SQLiteConnectionManager.GetStringValue(nullValue, "none", True))
            Assert.Equal(#2026-12-16#, SQLiteConnectionManager.GetDateTimeValue(nullValue, #2026-12-16#))

            ' German formatting uses a comma, so a culture-sensitive 2.5 would become "select
            ' 2,5", which returns 2 in its first column; reading back 2.5 shows the value is
            ' written the same in every culture.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            Assert.Equal(2.5, CDbl(store.ExecuteSingleItemQuery("select " & SQLiteConnectionManager.AsValueString(2.5))))
        Finally
            ' The thread's culture is restored so that later tests running on it are unaffected.
            Thread.CurrentThread.CurrentCulture = culture
            store.CloseDatabase()
        End Try
    End Sub

End Class
