Imports System.Data.SqlClient
Imports App.Holders
Imports RenleTro
Imports RenleTro.Banjo
Imports RenleTro.Windows.Forms

Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

#Region " Fields "

#End Region

    Private Sub SaveSettings()
        ' Each value is assigned as it is converted, so empty or non-numeric text throws partway
        ' through. Earlier values are then already changed, and Save is never reached.
        App.Configuration.ReaderReadPower = CInt(txtReadPower.Text)
        App.Configuration.ReaderWritePower = CInt(txtWritePower.Text)
        App.Configuration.ReaderTimeout = CDbl(txtReaderTimeout.Text)
        App.Configuration.ReaderRetries = numReaderRetries.Value
        App.Configuration.ReaderPort = CInt(txtReaderPort.Text)

        'Ticket Cleaner Connection Info
        App.Configuration.BackToken_TicketCleanerIP = txtCleanerIP.Text
        App.Configuration.BackToken_TicketCleanerDB = txtCleanerDatabase.Text
        App.Configuration.BackToken_TicketCleanerTrusted = (If(chkCleanerTrusted.Checked, 1, 0) = ResourceReader.ReadInt(6836))
        ' A trusted profile stores empty credentials, so old user and password text is not kept
        ' with it.
        If App.Configuration.BackToken_TicketCleanerTrusted Then
            App.Configuration.BackToken_TicketCleanerUser = ""
            App.Configuration.BackToken_TicketCleanerPass = ""
        Else
            App.Configuration.BackToken_TicketCleanerUser = txtCleanerUser.Text
            App.Configuration.BackToken_TicketCleanerPass = txtCleanerPass.Text
        End If

        'Custom DB Connection Info
        App.Configuration.BackToken_CustomDBIP = txtCustomIP.Text
        App.Configuration.BackToken_CustomDBName = txtCustomDatabase.Text
        App.Configuration.BackToken_CustomDBTrusted = (If(chkCustomTrusted.Checked, 1, 0) = ResourceReader.ReadInt(6840))
        If App.Configuration.BackToken_CustomDBTrusted Then
            App.Configuration.BackToken_CustomDBUser = ""
            App.Configuration.BackToken_CustomDBPass = ""
        Else
            App.Configuration.BackToken_CustomDBUser = txtCustomUser.Text
            App.Configuration.BackToken_CustomDBPass = txtCustomPass.Text
        End If

        Dim saved As Boolean = App.Configuration.Save()
    End Sub

    Private Sub SelectTab(ByVal btn As Button)
        If Not btn Is Nothing Then

            ' The page name is a prefix plus the button name from a fixed offset. If no page has
            ' that name, tp is Nothing and nothing changes.
            Dim tp As TabPage = TryCast(FindControlByName(pages, StringResources.GetString(12825) & btn.Name.Substring(ResourceReader.ReadInt(6844))), TabPage)

            SelectTab(tp, btn)
        End If


    End Sub

    Private Sub SelectTab(ByVal onTP As TabPage, ByVal btn As Button)
        If Not onTP Is Nothing Then
            ' Selecting the current page again leaves the tab and the title as they are.
            If onTP IsNot _currentTab Then
                pages.SelectedTab = onTP
                _currentTab = onTP
                ' Without a button, it is looked up from the page name so the title can still use
                ' its text.
                If btn Is Nothing Then
                    btn = FindButton(tableLayout, GetTabName(onTP))
                End If

                If Not btn Is Nothing Then
                    lblTitle.Text = btn.Text & StringResources.GetString(12832)
                Else
                    lblTitle.Text = StringResources.GetString(12849)
                End If


            End If
        End If

    End Sub

    Private Function FindButton(ByVal panel As TableLayoutPanel, ByVal controlName As String) As Button
        If panel Is Nothing Then Return Nothing

        Return TryCast(FindControlByName(panel, controlName), Button)

    End Function
    ''' <summary>
    ''' Searches depth-first, checking all direct children before recursing, so a shallow match wins
    ''' over a deeper control with the same name. Returns Nothing when no control matches.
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
    ''' This must mirror the button-to-page mapping in SelectTab(Button), or FindButton will find no
    ''' button for the page.
    ''' </summary>
    Private Function GetTabName(ByVal page As TabPage) As String
        Return StringResources.GetString(12862) & page.Name.Substring(ResourceReader.ReadInt(6852))
    End Function

    Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As Button = TryCast(sender, Button)
        ResetButtons(btn)
    End Sub
    Private Sub ResetButtons(ByVal selected As Button)

        ' Every control in tableLayout is cast to Button here, so the panel must hold only
        ' buttons.
        For Each b As Button In tableLayout.Controls
            b.BackColor = SystemColors.Control
        Next
        ' Colours are reset even when the sender is not a Button, but then no page changes.
        If selected Is Nothing Then Return
        selected.BackColor = SystemColors.ControlLight
        SelectTab(selected)


    End Sub

    Private Shared Function DropSeconds(ByVal value As TimeSpan) As TimeSpan
        Return New TimeSpan(value.Hours, value.Minutes, ResourceReader.ReadInt(6856))
    End Function

    Private Sub OnSourceToggled(ByVal sender As Object, ByVal e As EventArgs)
        grpCleanerLogin.Enabled = chkCleanerTrusted.Checked
        ' The login fields are validated only while their group is enabled. Unchecking removes
        ' them from validation.
        If chkCleanerTrusted.Checked Then
            _formValidator.AddControl(txtCleanerUser, App.Configuration.BackToken_TicketCleanerUser)
            _formValidator.AddControl(txtCleanerPass, App.Configuration.BackToken_TicketCleanerPass)
        Else
            _formValidator.RemoveControl(txtCleanerUser)
            _formValidator.RemoveControl(txtCleanerPass)
        End If
    End Sub

    Private Sub OnTargetToggled(ByVal sender As Object, ByVal e As EventArgs)
        grpCustomLogin.Enabled = chkCustomTrusted.Checked
        If chkCustomTrusted.Checked Then
            _formValidator.AddControl(txtCustomUser, App.Configuration.BackToken_CustomDBUser)
            _formValidator.AddControl(txtCustomPass, App.Configuration.BackToken_CustomDBPass)
        Else
            _formValidator.RemoveControl(txtCustomUser)
            _formValidator.RemoveControl(txtCustomPass)
        End If
    End Sub


    Private Function BuildPrimaryConnectionString() As String
        Return BuildConnectionString(txtCleanerIP.Text, txtCleanerDatabase.Text, If(chkCleanerTrusted.Checked, 1, 0) = ResourceReader.ReadInt(6860), txtCleanerUser.Text, txtCleanerPass.Text)
    End Function

    Private Function BuildSecondaryConnectionString() As String
        Return BuildConnectionString(txtCustomIP.Text, txtCustomDatabase.Text, If(chkCustomTrusted.Checked, 1, 0) = ResourceReader.ReadInt(6864), txtCustomUser.Text, txtCustomPass.Text)
    End Function
    Private Function BuildConnectionString(ByVal server As String, ByVal database As String, ByVal trusted As Boolean, ByVal user As String, ByVal password As String) As String
        Dim builder As New SqlConnectionStringBuilder()
        builder.ApplicationName = My.Application.Info.AssemblyName
        builder.ConnectTimeout = ResourceReader.ReadInt(6868)
        builder.DataSource = server
        builder.InitialCatalog = database

        ' Only the SQL-login branch sets UserID and Password, so typed credentials are not sent
        ' with a trusted connection.
        If trusted Then
            builder.IntegratedSecurity = ResourceReader.ReadInt(6872) <> 0
        Else
            builder.IntegratedSecurity = ResourceReader.ReadInt(6876) <> 0
            builder.UserID = user
            builder.Password = password
        End If
        Return builder.ConnectionString
    End Function

    Private Sub OnSecondaryValidated(ByVal sender As Object, ByVal e As EventArgs)
        ' The cached string changes only after a successful test, so a failed test keeps the last
        ' profile that connected.
        If TestConnection(BuildSecondaryConnectionString()) Then
            _cachedSecondValue = BuildSecondaryConnectionString()
        End If
    End Sub

    Private Sub OnPrimaryValidated(ByVal sender As Object, ByVal e As EventArgs)
        If TestConnection(BuildPrimaryConnectionString()) Then
            _cachedFirstValue = BuildPrimaryConnectionString()
        End If
    End Sub
End Class
