Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblOptionName As Label
    Friend WithEvents lblSeparator As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents chkEnableEmailNotifications As CheckBox
    Friend WithEvents lblSMTPServerName As Label
    Friend WithEvents txtSMTPServerName As TextBox
    Friend WithEvents lblFromAdrs As Label
    Friend WithEvents txtFromAddress As TextBox
    Friend WithEvents lblToAddress As Label
    Friend WithEvents txtToAddress As TextBox
    Friend WithEvents lblSubject As Label
    Friend WithEvents txtSubject As TextBox
    Friend WithEvents btnSendTestEmail As Button
    Friend WithEvents btnTestConnection As Button
    Friend WithEvents lblRG900Info As Label
    Friend WithEvents lblRG900Status As Label
    Friend WithEvents lblNewPassword1 As Label
    Friend WithEvents txtNewPassword1 As TextBox
    Friend WithEvents lblNewPassword2 As Label
    Friend WithEvents txtNewPassword2 As TextBox
    Friend WithEvents btnSetNewPassword As Button
    Friend WithEvents lblCurrentPassword As Label
    Friend WithEvents txtCurrentPassword As TextBox
    Friend WithEvents lblRG900Power As Label
    Friend WithEvents txtRFIDPower As TextBox
    Friend WithEvents lblRG900PowerUoM As Label
    Friend WithEvents tbcPanels As TabControl
    Friend WithEvents tabGeneral As TabPage
    Friend WithEvents tabRFIDReader As TabPage
    Friend WithEvents tabSecurity As TabPage
    Friend WithEvents tabDatabase As TabPage
    Friend WithEvents tabEmailNotification As TabPage
    Friend WithEvents tlpMenu As TableLayoutPanel
    Friend WithEvents btnSecurity As Button
    Friend WithEvents btnRFIDReader As Button
    Friend WithEvents btnGeneral As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtPassword2Current As TextBox
    Friend WithEvents txtPassword2New1 As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtPassword2New2 As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents btnSetNewPassword2 As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtRxSensitivity As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents cbAnt4 As CheckBox
    Friend WithEvents cbAnt3 As CheckBox
    Friend WithEvents cbAnt2 As CheckBox
    Friend WithEvents cbAnt1 As CheckBox
    Friend WithEvents lblRG900SerialNumber As Label
    Friend WithEvents cboRG950SerialNumber As ComboBox
    Friend WithEvents cbxUseMultiAntenna As CheckBox
    Friend WithEvents docmDatabaseApplication As TextBox
    Friend WithEvents docmDatabaseSqlite As TextBox
    Friend WithEvents docmPrintingRfid As TextBox
    Friend WithEvents docmPrintingWidget As TextBox
    Friend WithEvents lblStatus As Label
    Friend WithEvents txtRequestTimeout As TextBox
    Friend WithEvents txtPingTimeout As TextBox
    Friend WithEvents txtLogLevel As TextBox
    Friend WithEvents txtRetryCount As TextBox
    Friend WithEvents cboLanguage As ComboBox
    Friend WithEvents txtComPort As TextBox
    Friend WithEvents chkUseMXeControl As CheckBox
    Friend WithEvents txtXmlTemplate As TextBox
    Friend WithEvents txtXmlOutput As TextBox
    Friend WithEvents chkAutoReconnect As CheckBox
    Friend WithEvents txtDatabase As TextBox
    Friend WithEvents txtAltDatabase As TextBox
    Friend WithEvents chkLengthPrefix As CheckBox
    Friend WithEvents txtReadPower As TextBox
    Friend WithEvents txtWritePower As TextBox
    Friend WithEvents txtReaderTimeout As TextBox
    Friend WithEvents numReaderRetries As NumericUpDown
    Friend WithEvents txtReaderPort As TextBox

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblOptionName = New Label() With {.Location = New Point(136, 8), .AutoSize = True}
        Me.lblStatus = New Label() With {.Location = New Point(8, 470), .AutoSize = True}
        Me.btnOK = New Button() With {.Name = "btnOK", .Text = "OK", .Location = New Point(552, 465)}
        Me.btnCancel = New Button() With {.Name = "btnCancel", .Text = "Cancel", .Location = New Point(632, 465)}

        ' Page buttons: tlpMenu holds only buttons
        Me.tlpMenu = New TableLayoutPanel() With {.Location = New Point(8, 8), .Size = New Size(120, 200), .ColumnCount = 1}
        Me.btnGeneral = New Button() With {.Name = "btnGeneral", .Text = "General", .Size = New Size(110, 30)}
        Me.btnRFIDReader = New Button() With {.Name = "btnRFIDReader", .Text = "RFID Reader", .Size = New Size(110, 30)}
        Me.btnSecurity = New Button() With {.Name = "btnSecurity", .Text = "Security", .Size = New Size(110, 30)}
        Me.btnDatabase = New Button() With {.Name = "btnDatabase", .Text = "Database", .Size = New Size(110, 30)}
        Me.btnTagData = New Button() With {.Name = "btnTagData", .Text = "Tag Data", .Size = New Size(110, 30)}
        Me.tlpMenu.Controls.AddRange(New Control() {Me.btnGeneral, Me.btnRFIDReader, Me.btnSecurity, Me.btnDatabase, Me.btnTagData})

        Me.tbcPanels = New TabControl() With {.Location = New Point(136, 32), .Size = New Size(576, 425)}
        Me.tabGeneral = New TabPage() With {.Name = "tabGeneral", .Text = "General"}
        Me.tabRFIDReader = New TabPage() With {.Name = "tabRFIDReader", .Text = "RFID Reader"}
        Me.tabSecurity = New TabPage() With {.Name = "tabSecurity", .Text = "Security"}
        Me.tabDatabase = New TabPage() With {.Name = "tabDatabase", .Text = "Database"}
        Me.tabTagData = New TabPage() With {.Name = "tabTagData", .Text = "Tag Data"}
        Me.tbcPanels.Controls.AddRange(New Control() {Me.tabGeneral, Me.tabRFIDReader, Me.tabSecurity, Me.tabDatabase, Me.tabTagData})

        ' General
        Me.txtRequestTimeout = New TextBox()
        Me.txtPingTimeout = New TextBox()
        Me.txtLogLevel = New TextBox()
        Me.txtRetryCount = New TextBox()
        Me.cboLanguage = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Me.txtXmlTemplate = New TextBox()
        Me.txtXmlOutput = New TextBox()
        Me.chkAutoReconnect = New CheckBox() With {.Text = "Auto reconnect"}
        Me.docmPrintingRfid = New TextBox()
        Me.docmPrintingWidget = New TextBox()
        AddRow(Me.tabGeneral, 0, "Request timeout", Me.txtRequestTimeout)
        AddRow(Me.tabGeneral, 1, "Ping timeout", Me.txtPingTimeout)
        AddRow(Me.tabGeneral, 2, "Log level", Me.txtLogLevel)
        AddRow(Me.tabGeneral, 3, "Retry count", Me.txtRetryCount)
        AddRow(Me.tabGeneral, 4, "Language", Me.cboLanguage)
        AddRow(Me.tabGeneral, 5, "XML template", Me.txtXmlTemplate)
        AddRow(Me.tabGeneral, 6, "XML output", Me.txtXmlOutput)
        AddRow(Me.tabGeneral, 7, Nothing, Me.chkAutoReconnect)
        AddRow(Me.tabGeneral, 8, "RFID printer", Me.docmPrintingRfid)
        AddRow(Me.tabGeneral, 9, "Widget printer", Me.docmPrintingWidget)

        ' RFID reader
        Me.cboRG950SerialNumber = New ComboBox()
        Me.txtComPort = New TextBox()
        Me.chkUseMXeControl = New CheckBox() With {.Text = "Use MXe control"}
        Me.chkLengthPrefix = New CheckBox() With {.Text = "Length prefix"}
        Me.txtReadPower = New TextBox()
        Me.txtWritePower = New TextBox()
        Me.txtReaderTimeout = New TextBox()
        Me.numReaderRetries = New NumericUpDown()
        Me.txtReaderPort = New TextBox()
        Me.lblRG900Info = New Label() With {.AutoSize = True}
        Me.lblRG900Status = New Label() With {.AutoSize = True}
        AddRow(Me.tabRFIDReader, 0, "Serial number", Me.cboRG950SerialNumber)
        AddRow(Me.tabRFIDReader, 1, "COM port", Me.txtComPort)
        AddRow(Me.tabRFIDReader, 2, Nothing, Me.chkUseMXeControl)
        AddRow(Me.tabRFIDReader, 3, Nothing, Me.chkLengthPrefix)
        AddRow(Me.tabRFIDReader, 4, "Read power", Me.txtReadPower)
        AddRow(Me.tabRFIDReader, 5, "Write power", Me.txtWritePower)
        AddRow(Me.tabRFIDReader, 6, "Reader timeout", Me.txtReaderTimeout)
        AddRow(Me.tabRFIDReader, 7, "Reader retries", Me.numReaderRetries)
        AddRow(Me.tabRFIDReader, 8, "Reader port", Me.txtReaderPort)
        AddRow(Me.tabRFIDReader, 9, "Reader", Me.lblRG900Info)
        AddRow(Me.tabRFIDReader, 10, "Tags read", Me.lblRG900Status)

        ' Security
        Me.txtCurrentPassword = New TextBox() With {.UseSystemPasswordChar = True}
        Me.txtNewPassword1 = New TextBox() With {.UseSystemPasswordChar = True}
        Me.txtNewPassword2 = New TextBox() With {.UseSystemPasswordChar = True}
        Me.btnSetNewPassword = New Button() With {.Text = "Set password", .AutoSize = True}
        AddRow(Me.tabSecurity, 0, "Current password", Me.txtCurrentPassword)
        AddRow(Me.tabSecurity, 1, "New password", Me.txtNewPassword1)
        AddRow(Me.tabSecurity, 2, "Confirm password", Me.txtNewPassword2)
        AddRow(Me.tabSecurity, 3, Nothing, Me.btnSetNewPassword)

        ' Database
        Me.txtDatabase = New TextBox()
        Me.txtAltDatabase = New TextBox()
        Me.docmDatabaseApplication = New TextBox()
        Me.docmDatabaseSqlite = New TextBox()
        AddRow(Me.tabDatabase, 0, "Database", Me.txtDatabase)
        AddRow(Me.tabDatabase, 1, "Alt. database", Me.txtAltDatabase)
        AddRow(Me.tabDatabase, 2, "Application database", Me.docmDatabaseApplication)
        AddRow(Me.tabDatabase, 3, "SQLite database", Me.docmDatabaseSqlite)

        Me.GroupBox4 = New GroupBox() With {.Text = "GalaxyTrack database", .Location = New Point(8, 120), .Size = New Size(270, 240)}
        Me.txtGalaxyTrackSQLDataSource = New TextBox()
        Me.txtGalaxyTrackSqlInitialCatalog = New TextBox()
        Me.cbGalaxyTrackUseSQLLogin = New CheckBox() With {.Text = "Use SQL login"}
        Me.pnlGalaxyTrackSQLLogin = New Panel() With {.Location = New Point(0, 120), .Size = New Size(268, 64), .Enabled = False}
        Me.txtGalaxyTrackSQLUser = New TextBox()
        Me.txtGalaxyTrackSQLPassword = New TextBox() With {.UseSystemPasswordChar = True}
        Me.btnTestGalaxyTrackSqlConnectionString = New Button() With {.Text = "Test", .AutoSize = True}
        AddRow(Me.GroupBox4, 1, "Data source", Me.txtGalaxyTrackSQLDataSource)
        AddRow(Me.GroupBox4, 2, "Initial catalog", Me.txtGalaxyTrackSqlInitialCatalog)
        AddRow(Me.GroupBox4, 3, Nothing, Me.cbGalaxyTrackUseSQLLogin)
        Me.GroupBox4.Controls.Add(Me.pnlGalaxyTrackSQLLogin)
        AddRow(Me.pnlGalaxyTrackSQLLogin, 0, "User", Me.txtGalaxyTrackSQLUser)
        AddRow(Me.pnlGalaxyTrackSQLLogin, 1, "Password", Me.txtGalaxyTrackSQLPassword)
        AddRow(Me.GroupBox4, 7, Nothing, Me.btnTestGalaxyTrackSqlConnectionString)

        Me.GroupBox5 = New GroupBox() With {.Text = "Banjo database", .Location = New Point(286, 120), .Size = New Size(270, 240)}
        Me.txtBanjoSqlDataSource = New TextBox()
        Me.txtBanjoSqlInitialCatalog = New TextBox()
        Me.cbBanjoUseSqlLogin = New CheckBox() With {.Text = "Use SQL login"}
        Me.pnlBanjoSqlLogin = New Panel() With {.Location = New Point(0, 120), .Size = New Size(268, 64), .Enabled = False}
        Me.txtBanjoSqlUser = New TextBox()
        Me.txtBanjoSqlPassword = New TextBox() With {.UseSystemPasswordChar = True}
        Me.btnTestBanjoSqlConnectionString = New Button() With {.Text = "Test", .AutoSize = True}
        AddRow(Me.GroupBox5, 1, "Data source", Me.txtBanjoSqlDataSource)
        AddRow(Me.GroupBox5, 2, "Initial catalog", Me.txtBanjoSqlInitialCatalog)
        AddRow(Me.GroupBox5, 3, Nothing, Me.cbBanjoUseSqlLogin)
        Me.GroupBox5.Controls.Add(Me.pnlBanjoSqlLogin)
        AddRow(Me.pnlBanjoSqlLogin, 0, "User", Me.txtBanjoSqlUser)
        AddRow(Me.pnlBanjoSqlLogin, 1, "Password", Me.txtBanjoSqlPassword)
        AddRow(Me.GroupBox5, 7, Nothing, Me.btnTestBanjoSqlConnectionString)
        Me.tabDatabase.Controls.AddRange(New Control() {Me.GroupBox4, Me.GroupBox5})

        ' Handlers
        AddHandler Me.btnSetNewPassword.Click, AddressOf Me.OnSetNewPasswordClicked
        AddHandler Me.btnOK.Click, AddressOf Me.OkButton_Click
        AddHandler Me.btnCancel.Click, AddressOf Me.CancelButton_Click
        For Each b As Button In Me.tlpMenu.Controls
            AddHandler b.Click, AddressOf Me.OnButtonClick
        Next
        AddHandler Me.cbGalaxyTrackUseSQLLogin.CheckedChanged, AddressOf Me.OnGalaxyTrackUseSQLLoginToggled
        AddHandler Me.cbBanjoUseSqlLogin.CheckedChanged, AddressOf Me.OnBanjoUseSqlLoginToggled
        AddHandler Me.btnTestGalaxyTrackSqlConnectionString.Click, AddressOf Me.OnTestGalaxyTrackConnectionClicked
        AddHandler Me.btnTestBanjoSqlConnectionString.Click, AddressOf Me.OnTestBanjoConnectionClicked

        Me.ClientSize = New Size(720, 500)
        Me.Text = "Options"
        Me.Controls.AddRange(New Control() {Me.tlpMenu, Me.lblOptionName, Me.tbcPanels, Me.lblStatus, Me.btnOK, Me.btnCancel})
    End Sub

    ''' <summary>
    ''' Places a caption (when given) and its field on one row of the parent, rows 28 pixels apart.
    ''' </summary>
    Private Shared Sub AddRow(parent As Control, row As Integer, caption As String, field As Control)
        If caption IsNot Nothing Then
            parent.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Location = New Point(8, 11 + row * 28)})
        End If
        field.Location = New Point(150, 8 + row * 28)
        parent.Controls.Add(field)
    End Sub
End Class
