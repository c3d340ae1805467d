Partial Class frmEnterPassword
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblPassword As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblPassword = New Label() With {.Text = "Password", .Location = New Point(12, 15), .AutoSize = True}
        Me.txtPassword = New TextBox() With {.Location = New Point(80, 12), .Size = New Size(180, 20), .UseSystemPasswordChar = True}
        Me.btnOK = New Button() With {.Text = "OK", .Location = New Point(104, 44), .DialogResult = DialogResult.OK}
        Me.btnCancel = New Button() With {.Text = "Cancel", .Location = New Point(185, 44), .DialogResult = DialogResult.Cancel}

        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New Size(272, 79)
        Me.Controls.AddRange(New Control() {Me.lblPassword, Me.txtPassword, Me.btnOK, Me.btnCancel})
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEnterPassword"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Enter Password"
    End Sub

End Class
