Imports NorthernApex.Banjo
Imports NorthernApex.FTDI
Imports NorthernApex.Utilities.Core
Imports NorthernApex.Utilities.Form
Imports NorthernApex.Windows.Forms

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region "Member Variables"
#End Region

#Region "Form Events"
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The base call raises the Load event, so any Load handlers run before the setup below.
        MyBase.OnLoad(e)
        '
        '   Initialize button enable-disable
        '
        For Each ctrl As Control In GroupBox5.Controls
            ' Each control in GroupBox5 is enabled only if the dialog was opened read-only.
            NorthernApex.Windows.Forms.FormUtilities.SetContainerAndChildControlEnabled(ctrl, _isViewOnly = True)
        Next
        _currentTab = Nothing
        '
        '   Select the database page
        '
        ResetButtons(btnDatabase)
        SelectTab(btnDatabase)
        '
        '   Add known FTDI device serial numbers so the
        '   fixed values can be used
        '
        cboRG950SerialNumber.Items.Clear()
        Dim deviceInfoList As List(Of FTDI.DeviceInfo) = Nothing
        ' The list stays Nothing unless ListDevices returns True, so the loop runs only after a
        ' successful call.
        If FTDI.ListDevices(deviceInfoList, FTDI.StatusCode.NSUCCESS) Then
            For Each info In deviceInfoList
                ' Only FT232R chips are listed; other FTDI devices are skipped.
                If info.ID = FTDI.DeviceId.FT232R Then
                    ' Items.Add returns the new item's index, so each FT232R device found becomes
                    ' the selection; with several devices the last one listed stays selected, and
                    ' with none the list stays empty.
                    cboRG950SerialNumber.SelectedIndex = cboRG950SerialNumber.Items.Add(info.SerialNumber)
                End If
            Next
        End If
        '
        '   Form validation
        '
        _formValidator = New NorthernApex.Windows.Forms.FormValidator()
        ' The handler is attached before InitializeBindings runs.
        AddHandler _formValidator.MovingFocusToControl, AddressOf mValidator_MovingFocusToControl
        '
        '   Bind the settings to the controls
        '
        InitializeBindings()
    End Sub
#End Region

End Class
