' Loads configuration values into the options dialog and handles its buttons. InitializeBindings
' copies each setting into a control and registers many of them with _formValidator, along with
' limits read through ResourceReader. OkButton_Click closes the dialog only when ValidateAndSave
' succeeds, and only then calls SaveSettings to write the values back. The password handler works
' on its own and saves the configuration at once. When validation moves focus to a control, the
' validator callback brings that control's tab forward.
Imports App.Holders

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    Private Sub OnSetNewPasswordClicked(sender As Object, e As EventArgs)
        ' String.Compare returns 0 on a match, and its third argument is ignoreCase, so a nonzero
        ' resource value makes this check ignore case.
        If String.Compare(App.Configuration.OptionsPassword, txtCurrentPassword.Text, ResourceReader.ReadInt(6408) <> 0) = 0 Then
            ' The new password must match its confirmation under the same kind of check, with its
            ' case rule taken from a separate resource value.
            If String.Compare(txtNewPassword1.Text, txtNewPassword2.Text, ResourceReader.ReadInt(6412) <> 0) = 0 Then
                App.Configuration.OptionsPassword = txtNewPassword1.Text
                ' If Save returns False, the method returns before the fields are cleared, so the
                ' typed text stays for another try.
                If Not App.Configuration.Save() Then
                    MessageBox.Show(Messages.PasswordNotSaved_Body, Messages.ChangePassword_Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                ' The fields are cleared once the write succeeds, so another change needs the
                ' current password typed again.
                txtCurrentPassword.Text = Nothing
                txtNewPassword1.Text = Nothing
                txtNewPassword2.Text = Nothing
            Else
                ' The MessageBoxOptions flags come from a resource integer cast to the enum.
                MessageBox.Show(Messages.PasswordMismatch_Body, Messages.ChangePassword_Title, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(ResourceReader.ReadInt(6428), MessageBoxOptions))
            End If
        Else
            MessageBox.Show(Messages.PasswordIncorrect_Body, Messages.ChangePassword_Title, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, CType(ResourceReader.ReadInt(6444), MessageBoxOptions))
        End If
    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs)
        ' If ValidateAndSave fails, nothing is written and the dialog stays open.
        If ValidateAndSave() Then
            SaveSettings()
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs)
        ' Setting DialogResult closes a modal form without calling SaveSettings.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Public Sub mValidator_MovingFocusToControl(Ctrl As Control)
        ' TryCast yields Nothing when the control sits inside another container rather than
        ' directly on a TabPage, and SelectTab then receives Nothing.
        SelectTab(TryCast(Ctrl.Parent, TabPage), Nothing)
    End Sub

    Private Sub InitializeBindings()
        ' The control, the current value, the lower and upper limits and an integer setting are
        ' all registered together, so validation knows the allowed range.
        _formValidator.RegisterControl(txtRequestTimeout, App.Configuration.RequestTimeout, ResourceReader.ReadDouble(6456), ResourceReader.ReadDouble(6464), ResourceReader.ReadInt(6472), False, False)
        _formValidator.RegisterControl(txtPingTimeout, App.Configuration.PingTimeout, ResourceReader.ReadDouble(6484), ResourceReader.ReadDouble(6492), ResourceReader.ReadInt(6500), False, False)

        txtLogLevel.Text = App.Configuration.LogLevel.ToString()
        _formValidator.RegisterControl(txtRetryCount, App.Configuration.RetryCount, ResourceReader.ReadInt(6512), ResourceReader.ReadInt(6516), False, False)

        ' FindStringExact returns -1 when no item matches the saved language, which leaves no item
        ' selected.
        cboLanguage.SelectedIndex = cboLanguage.FindStringExact(App.Configuration.Language)

        ' Without _mxeControl, the COM port limits come from resources and the check box is forced
        ' off and disabled. With it, the range comes from the control's own MinimumPort and
        ' MaximumPort.
        If _mxeControl Is Nothing Then
            _formValidator.RegisterControl(txtComPort, App.Configuration.ComPort, ResourceReader.ReadDouble(6528), ResourceReader.ReadDouble(6536), ResourceReader.ReadInt(6544), False, False)

            chkUseMXeControl.Checked = False
            chkUseMXeControl.Enabled = False
        Else
            _formValidator.RegisterControl(txtComPort, App.Configuration.ComPort, _mxeControl.MinimumPort, _mxeControl.MaximumPort, ResourceReader.ReadInt(6564), False, False)
        End If

        _formValidator.RegisterControl(txtXmlTemplate, App.Configuration.XmlTemplatePath)
        _formValidator.RegisterControl(txtXmlOutput, App.Configuration.XmlOutputPath)
        ' The flag becomes 1 or 0 and is compared with a resource integer, so that value decides
        ' which setting shows as checked.
        chkAutoReconnect.Checked = (If(App.Configuration.AutoReconnect, 1, 0) = ResourceReader.ReadInt(6576))

        _formValidator.RegisterControl(txtDatabase, App.Configuration.DatabasePath)
        _formValidator.RegisterControl(txtAltDatabase, App.Configuration.AltDatabasePath)
        chkLengthPrefix.Checked = (If(App.Configuration.EthernetLengthPrefix, 1, 0) = ResourceReader.ReadInt(6580))

        txtReadPower.Text = App.Configuration.ReaderReadPower.ToString()
        txtWritePower.Text = App.Configuration.ReaderWritePower.ToString()
        txtReaderTimeout.Text = App.Configuration.ReaderTimeout.ToString()
        ' NumericUpDown.Value throws if the stored count falls outside the control's Minimum and
        ' Maximum.
        numReaderRetries.Value = App.Configuration.ReaderRetries
        txtReaderPort.Text = App.Configuration.ReaderPort.ToString()

        _formValidator.RegisterControl(txtGalaxyTrackSQLDataSource, App.Configuration.PrimaryServer)
        _formValidator.RegisterControl(txtGalaxyTrackSqlInitialCatalog, App.Configuration.PrimaryDatabase)
        txtGalaxyTrackSQLUser.Text = App.Configuration.PrimaryUserName
        txtGalaxyTrackSQLPassword.Text = App.Configuration.PrimaryPassword
        ' The inverse of how SaveSettings reads the check box; checking it registers the login fields.
        cbGalaxyTrackUseSQLLogin.Checked = (If(App.Configuration.PrimaryIntegratedSecurity, 1, 0) = ResourceReader.ReadInt(6836))

        _formValidator.RegisterControl(txtBanjoSqlDataSource, App.Configuration.SecondaryServer)
        _formValidator.RegisterControl(txtBanjoSqlInitialCatalog, App.Configuration.SecondaryDatabase)
        txtBanjoSqlUser.Text = App.Configuration.SecondaryUserName
        txtBanjoSqlPassword.Text = App.Configuration.SecondaryPassword
        cbBanjoUseSqlLogin.Checked = (If(App.Configuration.SecondaryIntegratedSecurity, 1, 0) = ResourceReader.ReadInt(6840))

        'Preserve current database connections
        _cachedPrimaryConnection = ConfigPaths.BuildPrimaryConnectionString()
        ' Both strings are built from the configuration as it stands at bind time, before any
        ' edits.
        _cachedSecondaryConnection = ConfigPaths.BuildSecondaryConnectionString()
    End Sub

End Class
