Imports System.IO

Public Class SerialNumberStoreTests

    ''' <summary>
    ''' Reads the folder that the store keeps its last-value file in.
    ''' </summary>
    Private Class StoreFolder
        Inherits SerialNumberStore

        Private Sub New()
            MyBase.New("")
        End Sub

        Public Shared ReadOnly Property Path As String
            Get
                Return LastTagSNLogFilePath
            End Get
        End Property
    End Class

    <Fact>
    Public Sub AnUpdateWritesTheLastSerialNumberEvenWhenItsFolderIsNew()
        If Directory.Exists(StoreFolder.Path) Then
            Directory.Delete(StoreFolder.Path, True)
        End If
        Dim store As New SerialNumberStore(Path.GetTempPath())
        store.Update(New TagSNLog(#2026-12-16#, 1000))
        ' Year, month and day, then the serial number, high byte first.
        Assert.Equal(New Byte() {&H7, &HEA, 12, 16, &H3, &HE8}, File.ReadAllBytes(Path.Combine(StoreFolder.Path, "TagSNStore.db3")))
    End Sub

End Class
