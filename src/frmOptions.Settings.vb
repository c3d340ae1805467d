' Copies the options dialog's reader and two database sections into App.Configuration and saves
' them, and drives the side menu that switches tab pages. A menu click passes through
' OnButtonClick to ResetButtons, which highlights the button and calls SelectTab to map the
' button's name onto a page in tbcPanels. _currentTab remembers the page on show, so selecting it
' again does nothing. The login checkboxes enable their credential panels and add or remove those
' boxes in _formValidator. Test buttons build a connection string from the current, unsaved fields
' and cache it when DBManager.TestConnection succeeds.
Imports System.Data.SqlClient
Imports App.Holders
Imports NorthernApex
Imports NorthernApex.Banjo
Imports NorthernApex.Windows.Forms

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Fields "

#End Region

    Private Sub SaveSettings()
        ' ValidateAndSave has already refused reader fields that are not numbers.
        App.Configuration.ReaderReadPower = CInt(txtReadPower.Text)
        App.Configuration.ReaderWritePower = CInt(txtWritePower.Text)
        App.Configuration.ReaderTimeout = CDbl(txtReaderTimeout.Text)
        App.Configuration.ReaderRetries = numReaderRetries.Value
        App.Configuration.ReaderPort = CInt(txtReaderPort.Text)

        'GalaxyTrack Connection Info
        App.Configuration.PrimaryServer = txtGalaxyTrackSQLDataSource.Text
        App.Configuration.PrimaryDatabase = txtGalaxyTrackSqlInitialCatalog.Text
        ' Integrated security comes from comparing the checkbox, as 0 or 1, with a resource
        ' integer, so which checked state means integrated depends on that resource.
        App.Configuration.PrimaryIntegratedSecurity = (If(cbGalaxyTrackUseSQLLogin.Checked, 1, 0) = ResourceReader.ReadInt(6836))
        ' With integrated security the stored user name and password are blanked, so earlier
        ' credentials do not stay in the configuration.
        If App.Configuration.PrimaryIntegratedSecurity Then
            App.Configuration.PrimaryUserName = ""
            App.Configuration.PrimaryPassword = ""
        Else
            App.Configuration.PrimaryUserName = txtGalaxyTrackSQLUser.Text
            App.Configuration.PrimaryPassword = txtGalaxyTrackSQLPassword.Text
        End If

        'Banjo Connection Info
        App.Configuration.SecondaryServer = txtBanjoSqlDataSource.Text
        App.Configuration.SecondaryDatabase = txtBanjoSqlInitialCatalog.Text
        ' Same mapping as the primary server, but compared against its own resource integer.
        App.Configuration.SecondaryIntegratedSecurity = (If(cbBanjoUseSqlLogin.Checked, 1, 0) = ResourceReader.ReadInt(6840))
        If App.Configuration.SecondaryIntegratedSecurity Then
            App.Configuration.SecondaryUserName = ""
            App.Configuration.SecondaryPassword = ""
        Else
            App.Configuration.SecondaryUserName = txtBanjoSqlUser.Text
            App.Configuration.SecondaryPassword = txtBanjoSqlPassword.Text
        End If

        ' A failed save only shows a message, and the values already assigned to App.Configuration
        ' stay in memory.
        If Not App.Configuration.Save() Then
            MessageBox.Show(strings.options__settingsNotSaved, strings.options__invalidSetting, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub SelectTab(ByVal btn As Button)
        If Not btn Is Nothing Then

            ' The page name is a resource prefix plus the button name with a resource-given count
            ' of leading characters cut off. Substring throws if the name is shorter than that
            ' count. A match that is not a TabPage becomes Nothing, which SelectTab ignores.
            Dim tp As TabPage = TryCast(FindControlByName(tbcPanels, StringResources.GetString(12825) & btn.Name.Substring(ResourceReader.ReadInt(6844))), TabPage)

            SelectTab(tp, btn)
        End If


    End Sub

    Private Sub SelectTab(ByVal onTP As TabPage, ByVal btn As Button)
        If Not onTP Is Nothing Then
            If onTP IsNot _currentTab Then
                tbcPanels.SelectedTab = onTP
                _currentTab = onTP
                If btn Is Nothing Then
                    ' Without a button, GetTabName maps the page back to its menu button, so this
                    ' mapping and the one in the other SelectTab must use matching prefixes and
                    ' offsets.
                    btn = FindButton(tlpMenu, GetTabName(onTP))
                End If

                If Not btn Is Nothing Then
                    lblOptionName.Text = btn.Text & StringResources.GetString(12832)
                Else
                    ' This fallback caption is used when no menu button matches the page.
                    lblOptionName.Text = StringResources.GetString(12849)
                End If


            End If
        End If

    End Sub

    Private Function FindButton(ByVal panel As TableLayoutPanel, ByVal controlName As String) As Button
        If panel Is Nothing Then Return Nothing

        Return TryCast(FindControlByName(panel, controlName), Button)

    End Function
    ''' <summary>
    ''' Checks every direct child before searching inside any child, so a direct child wins over a
    ''' deeper control with the same name. String.Equals compares ordinally and case-sensitively,
    ''' and Nothing comes back when nothing matches.
    ''' </summary>
    Private Function FindControlByName(ByVal parent As Control, ByVal controlName As String) As Control
        For Each child As Control In parent.Controls
            If child.Name.Equals(controlName) Then
                Return child
            End If
        Next

        For Each child As Control In parent.Controls
            Dim c = FindControlByName(child, controlName)
            If c IsNot Nothing Then
                Return c
            End If
        Next

        Return Nothing

    End Function
    ''' <summary>
    ''' Turns a page name into a button name, the reverse of the mapping used when a button is
    ''' clicked. Substring throws on names shorter than the resource offset.
    ''' </summary>
    Private Function GetTabName(ByVal page As TabPage) As String
        Return StringResources.GetString(12862) & page.Name.Substring(ResourceReader.ReadInt(6852))
    End Function

    Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' A sender that is not a Button becomes Nothing, so ResetButtons clears every highlight
        ' and selects no page.
        Dim btn As Button = TryCast(sender, Button)
        ResetButtons(btn)
    End Sub
    Private Sub ResetButtons(ByVal selected As Button)

        ' Every control in tlpMenu is cast to Button here, so the panel must hold only
        ' buttons.
        For Each b As Button In tlpMenu.Controls
            b.BackColor = SystemColors.Control
        Next
        If selected Is Nothing Then Return
        selected.BackColor = SystemColors.ControlLight
        SelectTab(selected)


    End Sub

    Private Shared Function DropSeconds(ByVal value As TimeSpan) As TimeSpan
        ' Keeps only hours and minutes and takes seconds from a resource integer, so days and
        ' milliseconds are lost: 1.02:30:45 keeps hours 2 and minutes 30.
        Return New TimeSpan(value.Hours, value.Minutes, ResourceReader.ReadInt(6856))
    End Function

    Private Sub OnGalaxyTrackUseSQLLoginToggled(ByVal sender As Object, ByVal e As EventArgs)
        ' The validator checks the user and password boxes only while the panel is enabled. The
        ' stored configuration value is passed along on each add.
        pnlGalaxyTrackSQLLogin.Enabled = cbGalaxyTrackUseSQLLogin.Checked
        If cbGalaxyTrackUseSQLLogin.Checked Then
            _formValidator.AddControl(txtGalaxyTrackSQLUser, App.Configuration.PrimaryUserName)
            _formValidator.AddControl(txtGalaxyTrackSQLPassword, App.Configuration.PrimaryPassword)
        Else
            _formValidator.RemoveControl(txtGalaxyTrackSQLUser)
            _formValidator.RemoveControl(txtGalaxyTrackSQLPassword)
        End If
    End Sub

    Private Sub OnBanjoUseSqlLoginToggled(ByVal sender As Object, ByVal e As EventArgs)
        pnlBanjoSqlLogin.Enabled = cbBanjoUseSqlLogin.Checked
        If cbBanjoUseSqlLogin.Checked Then
            _formValidator.AddControl(txtBanjoSqlUser, App.Configuration.SecondaryUserName)
            _formValidator.AddControl(txtBanjoSqlPassword, App.Configuration.SecondaryPassword)
        Else
            _formValidator.RemoveControl(txtBanjoSqlUser)
            _formValidator.RemoveControl(txtBanjoSqlPassword)
        End If
    End Sub


    Private Function BuildPrimaryConnectionString() As String
        ' Reads the live fields, so a connection can be tested before saving. Its checkbox
        ' comparison uses a resource integer separate from SaveSettings.
        Return BuildConnectionString(txtGalaxyTrackSQLDataSource.Text, txtGalaxyTrackSqlInitialCatalog.Text, If(cbGalaxyTrackUseSQLLogin.Checked, 1, 0) = ResourceReader.ReadInt(6860), txtGalaxyTrackSQLUser.Text, txtGalaxyTrackSQLPassword.Text)
    End Function

    Private Function BuildSecondaryConnectionString() As String
        Return BuildConnectionString(txtBanjoSqlDataSource.Text, txtBanjoSqlInitialCatalog.Text, If(cbBanjoUseSqlLogin.Checked, 1, 0) = ResourceReader.ReadInt(6864), txtBanjoSqlUser.Text, txtBanjoSqlPassword.Text)
    End Function
    ''' <summary>
    ''' The timeout and the IntegratedSecurity flag both come from resource integers, and a user and
    ''' password are set only on the non-trusted branch. SqlConnectionStringBuilder assembles the
    ''' keyword pairs.
    ''' </summary>
    Private Function BuildConnectionString(ByVal server As String, ByVal database As String, ByVal trusted As Boolean, ByVal user As String, ByVal password As String) As String
        Dim builder As New SqlConnectionStringBuilder()
        builder.ApplicationName = My.Application.Info.AssemblyName
        builder.ConnectTimeout = ResourceReader.ReadInt(6868)
        builder.DataSource = server
        builder.InitialCatalog = database

        If trusted Then
            builder.IntegratedSecurity = ResourceReader.ReadInt(6872) <> 0
        Else
            builder.IntegratedSecurity = ResourceReader.ReadInt(6876) <> 0
            builder.UserID = user
            builder.Password = password
        End If
        Return builder.ConnectionString
    End Function

    Private Sub OnTestBanjoConnectionClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' The string is built again for the cache, and only after a successful test. A failed test
        ' leaves any earlier cached value in place.
        If DBManager.TestConnection(BuildSecondaryConnectionString()) Then
            _cachedSecondaryConnection = BuildSecondaryConnectionString()
        End If
    End Sub

    Private Sub OnTestGalaxyTrackConnectionClicked(ByVal sender As Object, ByVal e As EventArgs)
        If DBManager.TestConnection(BuildPrimaryConnectionString()) Then
            _cachedPrimaryConnection = BuildPrimaryConnectionString()
        End If
    End Sub
End Class
