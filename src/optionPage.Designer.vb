<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class optionPage
    Inherits System.Windows.Forms.UserControl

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
        Me.PictureAddMail = New System.Windows.Forms.PictureBox()
        Me.ButtonSettings = New System.Windows.Forms.Button()
        CType(Me.PictureAddMail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureAddMail
        '
        Me.PictureAddMail.Image = New System.Drawing.Bitmap(16, 16)
        Me.PictureAddMail.Location = New System.Drawing.Point(12, 12)
        Me.PictureAddMail.Name = "PictureAddMail"
        Me.PictureAddMail.Size = New System.Drawing.Size(16, 16)
        '
        'ButtonSettings
        '
        Me.ButtonSettings.Location = New System.Drawing.Point(40, 8)
        Me.ButtonSettings.Name = "ButtonSettings"
        Me.ButtonSettings.Size = New System.Drawing.Size(200, 24)
        Me.ButtonSettings.Text = "DoRIS Einstellungen ..."
        '
        'optionPage
        '
        Me.Controls.Add(Me.PictureAddMail)
        Me.Controls.Add(Me.ButtonSettings)
        Me.Name = "optionPage"
        Me.Size = New System.Drawing.Size(400, 200)
        CType(Me.PictureAddMail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents PictureAddMail As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonSettings As System.Windows.Forms.Button
End Class
