Imports System.IO

Public Class SQLiteConnectionManagerTests

    Private Class TestStore
        Inherits SQLiteConnectionManager
    End Class

    <Fact>
    Public Sub CommandsRunOnARealFile()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db3")
        Dim store As New TestStore()
        store.OpenDatabase("Data Source=" & file)
        Try
            Assert.True(store.IsOpen)
            store.ExecuteNonQuery("create table SN (MfrDate text, SerialNumber integer)")
            Assert.Equal(1, store.ExecuteNonQuery("insert into SN values (" & SQLiteConnectionManager.AsValueString(#2026-12-16#, "yyyy-MM-dd", False) & ", " & SQLiteConnectionManager.AsValueString(257) & ")"))
            Assert.Equal(1, store.GetTableRows("SN"))
            Assert.Equal(257L, CLng(store.ExecuteSingleItemQuery("select SerialNumber from SN where MfrDate = '2026-12-16'")))
            Using reader = store.ExecuteQuery("select MfrDate from SN")
                Assert.True(reader.Read())
                Assert.Equal("2026-12-16", reader.GetString(0))
            End Using
            ' Failures are logged, not thrown: a bad command affects no row and a bad count is -1.
            Assert.Equal(0, store.ExecuteNonQuery("insert into Missing values (1)"))
            Assert.Equal(-1, store.ExecuteCountQuery("select count(*) from Missing"))
        Finally
            store.CloseDatabase()
        End Try
        Assert.False(store.IsOpen)
    End Sub

    <Fact>
    Public Sub OpeningAnInvalidConnectionLeavesItClosed()
        Dim store As New TestStore()
        store.OpenDatabase("Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "no", "such.db3") & ";FailIfMissing=True")
        Assert.False(store.IsOpen)
    End Sub

End Class
