' Gates the options form before saving by walking its controls through _formValidator and numeric
' checks, and stops at the first control that fails. On a failure it shows a message, moves focus
' to the offending control and returns False, so the caller decides whether the form stays open.
' It also compares fresh connection strings from BuildPrimaryConnectionString and
' BuildSecondaryConnectionString with _cachedPrimaryConnection and _cachedSecondaryConnection, so
' those cached fields must hold the values the form started with. The primary settings are always
' checked before the secondary ones.
Imports System.Data.SQLite
Imports DevExpress.XtraEditors
Imports NorthernApex
Imports NorthernApex.Banjo
Imports NorthernApex.Banjo.Data

Partial Public Class frmOptions
    Inherits Form

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure that blocks. Five hard errors come
    ''' first, then the primary and secondary server settings, where answering Yes lets the operator
    ''' go on. Returns True only when every check passed or was accepted.
    ''' </summary>
    Private Function ValidateAndSave() As Boolean

        ' No database connection
        If Not Me._formValidator.isValid(Me.docmDatabaseApplication) Then

            ' The box offers Yes and No, but its result is not read, so either answer ends here
            ' with False.
            MessageBox.Show(strings.options__cannotConnectApplication, strings.options__invalidSetting, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            ' The status text is replaced, so lblStatus shows only the latest failed check.
            Me.lblStatus.Text = strings.options__statusApplicationDatabase
            ' Focus goes to the failing control so the operator lands on the field to correct.
            Me.docmDatabaseApplication.Focus()
            Return False

            ' SQLite database cannot be used
        ElseIf Not Me._formValidator.isValid(Me.docmDatabaseSqlite) Then

            ' Reached only when the application database check passed, because the ElseIf chain
            ' stops at the first failure.
            MessageBox.Show(strings.options__cannotConnectDatabase, strings.options__invalidSetting, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.lblStatus.Text = strings.options__statusInvalidSetting
            Me.docmDatabaseSqlite.Focus()
            Return False

            ' RFID printer
        ElseIf Not Me._formValidator.isValid(Me.docmPrintingRfid) Then

            MessageBox.Show(strings.options__rfidPrinterMissing, strings.options__invalidSetting, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.lblStatus.Text = strings.options__statusInvalidSetting
            Me.docmPrintingRfid.Focus()
            Return False

            ' Widget printer
        ElseIf Not Me._formValidator.isValid(Me.docmPrintingWidget) Then

            MessageBox.Show(strings.options__widgetPrinterMissing, strings.options__invalidSetting, MessageBoxButtons.YesNo, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Me.lblStatus.Text = strings.options__statusWidgetPrinter
            Me.docmPrintingWidget.Focus()
            Return False

            ' Reader settings that SaveSettings converts to numbers
        ElseIf Not (IsNumeric(Me.txtReadPower.Text) AndAlso IsNumeric(Me.txtWritePower.Text) AndAlso IsNumeric(Me.txtReaderTimeout.Text) AndAlso IsNumeric(Me.txtReaderPort.Text)) Then

            ' All four reader boxes must pass IsNumeric, and empty text fails. Focus always goes
            ' to txtReadPower, even when another box is the bad one. For example, read power "30"
            ' with port "abc" shows this message and focuses read power.
            MessageBox.Show(strings.options__readerSettingNotNumber, strings.options__invalidSetting, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtReadPower.Focus()
            Return False

        Else

            ' Primary server
            If Not Me._formValidator.isValid(Me.txtGalaxyTrackSQLDataSource) Then
                ' Success only if the user wants to continue anyway
                If MessageBox.Show(strings.options__primaryServerMissing, strings.options__confirmSettings, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    ' The server and database checks call ResetButtons(btnOK) before returning
                    ' False. The four checks above do not.
                    Me.ResetButtons(Me.btnOK)
                    ' Answering No ends validation here, and the secondary checks never run.
                    Me.txtGalaxyTrackSQLDataSource.Focus()
                    Return False
                End If
            End If

            ' This runs whether or not the server check failed and was accepted, so a missing
            ' server and a missing database can each prompt in turn.
            If Not Me._formValidator.isValid(Me.txtGalaxyTrackSqlInitialCatalog) Then
                ' Success only if the user wants to continue anyway
                If MessageBox.Show(strings.options__primaryDatabaseMissing, strings.options__confirmSettings, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Me.ResetButtons(Me.btnOK)
                    Me.txtGalaxyTrackSqlInitialCatalog.Focus()
                    Return False
                End If
            End If

            ' User and password matter only for SQL login. These are hard errors with an OK button
            ' and no way to continue.
            If Me.cbGalaxyTrackUseSQLLogin.Checked Then
                If Not Me._formValidator.isValid(Me.txtGalaxyTrackSQLUser) Then
                    MessageBox.Show(strings.options__primaryUserMissing, strings.options__invalidSetting, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.ResetButtons(Me.btnOK)
                    Me.txtGalaxyTrackSQLUser.Focus()
                    Return False
                End If
                ' Reached only with a valid user, so the password message never appears together
                ' with the user message.
                If Not Me._formValidator.isValid(Me.txtGalaxyTrackSQLPassword) Then
                    MessageBox.Show(strings.options__primaryPasswordMissing, strings.options__invalidSetting, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.ResetButtons(Me.btnOK)
                    Me.txtGalaxyTrackSQLPassword.Focus()
                    Return False
                End If
            End If

            ' Primary connection changed
            If String.Compare(Me._cachedPrimaryConnection, Me.BuildPrimaryConnectionString(), False) <> 0 AndAlso MessageBox.Show(strings.options__primaryConnectionChanged, strings.options__confirmSettings, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly) <> DialogResult.Yes Then
                ' String.Compare with ignoreCase False treats a change of letter case alone as a
                ' change. Because of AndAlso, the prompt appears only when the strings differ, and
                ' answering Yes falls through to the Else branch.
                Me.ResetButtons(Me.btnOK)
                Me.txtGalaxyTrackSQLDataSource.Focus()
                Return False
            Else

                ' Secondary server
                If Not Me._formValidator.isValid(Me.txtBanjoSqlDataSource) Then
                    ' Success only if the user wants to continue anyway
                    If MessageBox.Show(strings.options__secondaryServerMissing, strings.options__confirmSettings, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                        ' This follows the same pattern as the primary server check: Yes accepts
                        ' the missing value and goes on.
                        Me.ResetButtons(Me.btnOK)
                        Me.txtBanjoSqlDataSource.Focus()
                        Return False
                    End If
                End If

                ' This is checked independently of the secondary server result, just like the
                ' primary database check.
                If Not Me._formValidator.isValid(Me.txtBanjoSqlInitialCatalog) Then
                    ' Success only if the user wants to continue anyway
                    If MessageBox.Show(strings.options__secondaryDatabaseMissing, strings.options__confirmSettings, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                        Me.ResetButtons(Me.btnOK)
                        Me.txtBanjoSqlInitialCatalog.Focus()
                        Return False
                    End If
                End If

                ' This applies only to the secondary connection's own login box, so the primary
                ' and secondary can use different login modes.
                If Me.cbBanjoUseSqlLogin.Checked Then
                    If Not Me._formValidator.isValid(Me.txtBanjoSqlUser) Then
                        MessageBox.Show(strings.options__secondaryUserMissing, strings.options__invalidSetting, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.ResetButtons(Me.btnOK)
                        Me.txtBanjoSqlUser.Focus()
                        Return False
                    End If
                    ' A password is demanded only after the user passed, matching the primary
                    ' order.
                    If Not Me._formValidator.isValid(Me.txtBanjoSqlPassword) Then
                        MessageBox.Show(strings.options__secondaryPasswordMissing, strings.options__invalidSetting, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.ResetButtons(Me.btnOK)
                        Me.txtBanjoSqlPassword.Focus()
                        Return False
                    End If
                End If

                ' Secondary connection changed
                If String.Compare(Me._cachedSecondaryConnection, Me.BuildSecondaryConnectionString(), False) <> 0 Then
                    ' The nested If acts like the primary AndAlso: the dialog is shown only when
                    ' the built string differs from the cached one. Focus goes to the secondary
                    ' data source, not to whichever field changed.
                    If MessageBox.Show(strings.options__secondaryConnectionChanged, strings.options__confirmSettings, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly) <> DialogResult.Yes Then
                        Me.ResetButtons(Me.btnOK)
                        Me.txtBanjoSqlDataSource.Focus()
                        Return False
                    End If
                End If

                ' Nothing is written here. True only means that every hard check passed and that
                ' each prompt shown along the way was answered Yes.
                Return True
            End If
        End If
    End Function

End Class
