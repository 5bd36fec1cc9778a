''' <summary>
''' The settings dialog. It reads and writes the keys that DoRISSettings.loadSettings reads.
''' </summary>
Public Class frmProperties

    Private Sub frmProperties_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        TextBoxURL.Text = GetSetting("MIRES Outlook AddIn", "Application", "URL", "")
        TextBoxUser.Text = GetSetting("MIRES Outlook AddIn", "Application", "UserName", "")
        ' This applies the same RndCrypt call, with the same key, that saveLogin applies when it
        ' stores the password.
        TextBoxPassword.Text = RndCrypt(GetSetting("MIRES Outlook AddIn", "Application", "Password", ""), "DoRIS/MIRES")
        ' Without a stored value, DocumentType starts as "DD" and DocumentTypeDV starts empty.
        TextBoxDocumentType.Text = GetSetting("MIRES Outlook AddIn", "Application", "DocumentType", "DD")
        TextBoxDocumentTypeDV.Text = GetSetting("MIRES Outlook AddIn", "Application", "DocumentTypeDV", "")
    End Sub

    Private Sub saveSettings()
        SaveSetting("MIRES Outlook AddIn", "Application", "URL", TextBoxURL.Text.Trim)
        ' The password goes through saveLogin, so it is stored in the same form as one entered on
        ' the login screen.
        saveLogin(TextBoxUser.Text.Trim, TextBoxPassword.Text)
        SaveSetting("MIRES Outlook AddIn", "Application", "DocumentType", TextBoxDocumentType.Text.Trim)
        SaveSetting("MIRES Outlook AddIn", "Application", "DocumentTypeDV", TextBoxDocumentTypeDV.Text.Trim)
    End Sub

    Private Sub ButtonLoadUserSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonLoadUserSettings.Click
        ' Saving comes first, so the registry already holds the typed values when the user
        ' settings are fetched. They stay saved even if the dialog is never closed with OK.
        saveSettings()
        DoRISSettings.loadUserSettingsFromDoRIS(TextBoxUser.Text.Trim, TextBoxPassword.Text, TextBoxURL.Text.Trim)
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        saveSettings()
        ' This runs after saveSettings, so anything it reads from the registry already has the new
        ' values.
        connectMain.handleVisibility()
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
