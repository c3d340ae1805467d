''' <summary>
''' The objects the program shares: one reader control and one barcode engine.
''' </summary>
Public Module Core
    Public ReadOnly Property MXeControl As New Global.Banjo.TagInitializer.MXeControl
    Public ReadOnly Property BarcodeEngine As New NorthernApex.Zebra.BarcodeEngine.BarcodeEngine
End Module

''' <summary>
''' Start-up settings that apply to the main form.
''' </summary>
Public Module StartupApplication
    Public Sub ConfigureForm(form As frmMain)
        form.SetLoggingLevel()
    End Sub
End Module

Public Enum ExpProcCodes As Byte
    None = 0
End Enum
