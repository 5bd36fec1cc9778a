''' <summary>
''' The page Outlook shows in its options dialog. PictureAddMail holds the fallback button icon.
''' </summary>
Public Class optionPage

    Private Sub ButtonSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSettings.Click
        connectMain.showFrmProp()
    End Sub

End Class
