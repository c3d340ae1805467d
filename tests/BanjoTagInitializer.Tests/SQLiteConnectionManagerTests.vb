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

    <Fact>
    Public Sub ValuesBecomeSqlLiterals()
        ' Truncated before the quotes are doubled.
        Assert.Equal("'it'''", SQLiteConnectionManager.AsValueString("it's", 3, False))
        Assert.Equal("NULL", SQLiteConnectionManager.AsValueString(CStr(Nothing), 5, True))
        Assert.Equal("''", SQLiteConnectionManager.AsValueString("", 5, False))
        Assert.Equal("NULL", SQLiteConnectionManager.AsValueString(CChar(Nothing), True))
        Assert.Equal("'x'", SQLiteConnectionManager.AsValueString("x"c, False))
        Assert.Equal("1", SQLiteConnectionManager.AsValueString(True))
        Assert.Equal("NULL", SQLiteConnectionManager.AsValueString(Date.MinValue, True))
        Assert.Equal("'2026-12-16T08:09:10.011'", SQLiteConnectionManager.AsValueString(New Date(2026, 12, 16, 8, 9, 10, 11), False))
    End Sub

    <Fact>
    Public Sub OnlyNothingReadsAsTheNullValue()
        Assert.Equal("none", SQLiteConnectionManager.GetStringValue(Nothing, "none", True))
        Assert.Equal("a b", SQLiteConnectionManager.GetStringValue("  a b ", "none", True))
        Assert.Equal(7, SQLiteConnectionManager.GetIntegerValue(Nothing, 7))
        Assert.Equal(65535, SQLiteConnectionManager.GetUShortValue(65535L, 0))
        Assert.Throws(Of InvalidCastException)(Function() SQLiteConnectionManager.GetIntegerValue(DBNull.Value, 7))
        Assert.Equal(5, SQLiteConnectionManager.Nz(DBNull.Value, 5))
    End Sub

End Class
