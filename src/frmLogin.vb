''' <summary>
''' The login screen. ret is True after OK, False after Cancel.
''' </summary>
Public Class frmLogin
    Friend ret As Boolean = False

    Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Only the user name is filled in from the key that saveLogin writes. The password always
        ' starts empty, so the user types it every time.
        TextBoxUser.Text = GetSetting("MIRES Outlook AddIn", "Application", "UserName", "")
        TextBoxPassword.Text = ""
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        ' The login is saved before ret is set, so a caller that sees ret as True finds the new
        ' name and password already in the registry.
        saveLogin(TextBoxUser.Text.Trim, TextBoxPassword.Text)
        ret = True
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancel.Click
        ret = False
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
