<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProperties
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelURL = New System.Windows.Forms.Label()
        Me.TextBoxURL = New System.Windows.Forms.TextBox()
        Me.LabelUser = New System.Windows.Forms.Label()
        Me.TextBoxUser = New System.Windows.Forms.TextBox()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.LabelDocumentType = New System.Windows.Forms.Label()
        Me.TextBoxDocumentType = New System.Windows.Forms.TextBox()
        Me.LabelDocumentTypeDV = New System.Windows.Forms.Label()
        Me.TextBoxDocumentTypeDV = New System.Windows.Forms.TextBox()
        Me.ButtonLoadUserSettings = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelURL
        '
        Me.LabelURL.Location = New System.Drawing.Point(12, 15)
        Me.LabelURL.Size = New System.Drawing.Size(130, 20)
        Me.LabelURL.Text = "URL"
        '
        'TextBoxURL
        '
        Me.TextBoxURL.Location = New System.Drawing.Point(150, 12)
        Me.TextBoxURL.Name = "TextBoxURL"
        Me.TextBoxURL.Size = New System.Drawing.Size(300, 20)
        '
        'LabelUser
        '
        Me.LabelUser.Location = New System.Drawing.Point(12, 45)
        Me.LabelUser.Size = New System.Drawing.Size(130, 20)
        Me.LabelUser.Text = "Benutzername"
        '
        'TextBoxUser
        '
        Me.TextBoxUser.Location = New System.Drawing.Point(150, 42)
        Me.TextBoxUser.Name = "TextBoxUser"
        Me.TextBoxUser.Size = New System.Drawing.Size(300, 20)
        '
        'LabelPassword
        '
        Me.LabelPassword.Location = New System.Drawing.Point(12, 75)
        Me.LabelPassword.Size = New System.Drawing.Size(130, 20)
        Me.LabelPassword.Text = "Passwort"
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Location = New System.Drawing.Point(150, 72)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = "*"c
        Me.TextBoxPassword.Size = New System.Drawing.Size(300, 20)
        '
        'LabelDocumentType
        '
        Me.LabelDocumentType.Location = New System.Drawing.Point(12, 105)
        Me.LabelDocumentType.Size = New System.Drawing.Size(130, 20)
        Me.LabelDocumentType.Text = "Dokumenttyp"
        '
        'TextBoxDocumentType
        '
        Me.TextBoxDocumentType.Location = New System.Drawing.Point(150, 102)
        Me.TextBoxDocumentType.Name = "TextBoxDocumentType"
        Me.TextBoxDocumentType.Size = New System.Drawing.Size(300, 20)
        '
        'LabelDocumentTypeDV
        '
        Me.LabelDocumentTypeDV.Location = New System.Drawing.Point(12, 135)
        Me.LabelDocumentTypeDV.Size = New System.Drawing.Size(130, 20)
        Me.LabelDocumentTypeDV.Text = "Vorgangstyp"
        '
        'TextBoxDocumentTypeDV
        '
        Me.TextBoxDocumentTypeDV.Location = New System.Drawing.Point(150, 132)
        Me.TextBoxDocumentTypeDV.Name = "TextBoxDocumentTypeDV"
        Me.TextBoxDocumentTypeDV.Size = New System.Drawing.Size(300, 20)
        '
        'ButtonLoadUserSettings
        '
        Me.ButtonLoadUserSettings.Location = New System.Drawing.Point(12, 170)
        Me.ButtonLoadUserSettings.Name = "ButtonLoadUserSettings"
        Me.ButtonLoadUserSettings.Size = New System.Drawing.Size(200, 25)
        Me.ButtonLoadUserSettings.Text = "Benutzereinstellungen laden"
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(290, 170)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 25)
        Me.ButtonOK.Text = "OK"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(375, 170)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 25)
        Me.ButtonCancel.Text = "Abbrechen"
        '
        'frmProperties
        '
        Me.AcceptButton = Me.ButtonOK
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(464, 210)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LabelURL, Me.TextBoxURL, Me.LabelUser, Me.TextBoxUser, Me.LabelPassword, Me.TextBoxPassword, Me.LabelDocumentType, Me.TextBoxDocumentType, Me.LabelDocumentTypeDV, Me.TextBoxDocumentTypeDV, Me.ButtonLoadUserSettings, Me.ButtonOK, Me.ButtonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmProperties"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DoRIS Einstellungen"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LabelURL As System.Windows.Forms.Label
    Friend WithEvents TextBoxURL As System.Windows.Forms.TextBox
    Friend WithEvents LabelUser As System.Windows.Forms.Label
    Friend WithEvents TextBoxUser As System.Windows.Forms.TextBox
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelDocumentType As System.Windows.Forms.Label
    Friend WithEvents TextBoxDocumentType As System.Windows.Forms.TextBox
    Friend WithEvents LabelDocumentTypeDV As System.Windows.Forms.Label
    Friend WithEvents TextBoxDocumentTypeDV As System.Windows.Forms.TextBox
    Friend WithEvents ButtonLoadUserSettings As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
End Class
