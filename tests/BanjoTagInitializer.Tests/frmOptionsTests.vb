Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Tests frmOptions by setting its controls directly, clicking OK or invoking a private handler,
''' then checking App.Configuration and a fresh AppSettings.Load. ShowsMessage runs an action while
''' a Windows Forms timer answers Yes to any message box that opens, so modal prompts cannot block a
''' test, and it reports whether a box appeared. CallPrivate reaches non-public handlers by
''' reflection. Every test reads and writes the shared App.Configuration and the saved settings.
''' </summary>
Public Class frmOptionsTests

    Private Shared Sub CallPrivate(form As frmOptions, name As String, ParamArray args() As Object)
        ' GetMethod matches by name among non-public instance methods only; if the name is not
        ' found, it returns Nothing and the Invoke call throws.
        GetType(frmOptions).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, args)
    End Sub

    ''' <summary>
    ''' Answers Yes to each message box the call shows, and tells whether one was shown.
    ''' </summary>
    Private Shared Function ShowsMessage(action As Action) As Boolean
        Dim shown As Boolean = False
        ' The Tick event runs on this thread's message loop, which a modal message box keeps
        ' pumping, so the timer fires while the box waits.
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Any open form other than frmOptions is taken to be a
                                        ' message box; ToList takes a copy, because answering a
                                        ' box closes it and changes OpenForms.
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) TypeOf f IsNot frmOptions).ToList()
                                            shown = True
                                            box.DialogResult = DialogResult.Yes
                                        Next
                                    End Sub
            closer.Start()
            action()
        End Using
        Return shown
    End Function

    <Fact>
    Public Sub OKSavesSettingsThatANewLoadReadsBack()
        Using form As New frmOptions(False, New MXeControl())
            ' Loading the form binds the settings to its fields, as ShowDialog does.
            form.Show()
            form.txtReadPower.Text = "27"
            form.txtWritePower.Text = "30"
            form.txtReaderTimeout.Text = "2.5"
            form.numReaderRetries.Value = 3
            form.txtReaderPort.Text = "4"
            form.txtGalaxyTrackSQLDataSource.Text = "gt-server"
            form.txtGalaxyTrackSqlInitialCatalog.Text = "GalaxyTrack"
            form.cbGalaxyTrackUseSQLLogin.Checked = True
            form.txtGalaxyTrackSQLUser.Text = "operator"
            form.txtGalaxyTrackSQLPassword.Text = "secret"
            form.txtBanjoSqlDataSource.Text = "banjo-server"
            form.txtBanjoSqlInitialCatalog.Text = "Banjo"
            ' The result is ignored, because this click may or may not show a confirmation.
            ShowsMessage(Sub() form.btnOK.PerformClick())
            ' An OK result shows the entries passed validation and the form accepted them.
            Assert.Equal(DialogResult.OK, form.DialogResult)
        End Using

        Dim loaded As AppSettings = AppSettings.Load()
        Assert.Equal(27, loaded.ReaderReadPower)
        Assert.Equal(30, loaded.ReaderWritePower)
        Assert.Equal(2.5, loaded.ReaderTimeout)
        Assert.Equal(3D, loaded.ReaderRetries)
        Assert.Equal(4, loaded.ReaderPort)
        ' The GalaxyTrack fields save to the primary server and database, and the Banjo fields
        ' save to the secondary ones.
        Assert.Equal("gt-server", loaded.PrimaryServer)
        Assert.Equal("GalaxyTrack", loaded.PrimaryDatabase)
        Assert.Equal("banjo-server", loaded.SecondaryServer)
        Assert.Equal("Banjo", loaded.SecondaryDatabase)
    End Sub

    <Fact>
    Public Sub OKRefusesAReaderFieldThatIsNoNumberAndChangesNothing()
        ' The form changes the read power to 25, but the timeout "soon" is refused, so the value
        ' must stay at 27, showing nothing is saved in part.
        App.Configuration.ReaderReadPower = 27
        Using form As New frmOptions(False, New MXeControl())
            form.Show()
            form.txtReadPower.Text = "25"
            form.txtReaderTimeout.Text = "soon"
            Assert.True(ShowsMessage(Sub() form.btnOK.PerformClick()))
            Assert.NotEqual(DialogResult.OK, form.DialogResult)
        End Using
        Assert.Equal(27, App.Configuration.ReaderReadPower)
    End Sub

    <Fact>
    Public Sub ThePasswordChangesOnlyWithTheCurrentOneAndAMatchingConfirmation()
        App.Configuration.OptionsPassword = "old"
        Using form As New frmOptions(False, New MXeControl())
            ' The form is never shown here; the handler is called directly by reflection with no
            ' sender.
            form.txtCurrentPassword.Text = "wrong"
            form.txtNewPassword1.Text = "new"
            form.txtNewPassword2.Text = "new"
            ' With the wrong current password, a message appears and the password stays unchanged.
            Assert.True(ShowsMessage(Sub() CallPrivate(form, "OnSetNewPasswordClicked", Nothing, EventArgs.Empty)))
            Assert.Equal("old", App.Configuration.OptionsPassword)

            form.txtCurrentPassword.Text = "old"
            form.txtNewPassword2.Text = "other"
            ' With the right current password but a confirmation that differs, the change is still
            ' refused.
            Assert.True(ShowsMessage(Sub() CallPrivate(form, "OnSetNewPasswordClicked", Nothing, EventArgs.Empty)))
            Assert.Equal("old", App.Configuration.OptionsPassword)

            form.txtNewPassword2.Text = "new"
            ' The valid change shows no message, updates the configuration, is persisted to the
            ' saved settings, and clears the current-password box.
            Assert.False(ShowsMessage(Sub() CallPrivate(form, "OnSetNewPasswordClicked", Nothing, EventArgs.Empty)))
            Assert.Equal("new", App.Configuration.OptionsPassword)
            Assert.Equal("new", AppSettings.Load().OptionsPassword)
            Assert.Equal("", form.txtCurrentPassword.Text)
        End Using
    End Sub

End Class
