Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' The rules of mainModul that every job rests on, and the settings dialog against what
''' DoRISSettings.loadSettings reads.
''' </summary>
Public Class RulesTests
    Inherits AddInTests

    <Test>
    Public Sub ServerRootIsTheUrlUpToTheWebClientPagesEndingInASlash()
        ' The URL is cut where the web client pages begin, in either letter case and with any
        ' query, and a slash is added only when it is missing, so the third case gains one and the
        ' fourth keeps its single slash.
        Assert.That(getURLSOAP("http://doris:8080/DoRIS/af/jsp/doristable.jsp"), [Is].EqualTo("http://doris:8080/DoRIS/"))
        Assert.That(getURLSOAP("http://doris:8080/DoRIS/AF/JSP/dorisaction.jsp?View=Toolbar"), [Is].EqualTo("http://doris:8080/DoRIS/"))
        Assert.That(getURLSOAP("http://doris:8080/DoRIS"), [Is].EqualTo("http://doris:8080/DoRIS/"))
        Assert.That(getURLSOAP("http://doris:8080/DoRIS/"), [Is].EqualTo("http://doris:8080/DoRIS/"))
    End Sub

    <Test>
    Public Sub DocumentTypeMustBeSet()
        Using dialogs As New Dialogs
            ' An accepted type shows no message; an empty or blank type is rejected, with one
            ' message each, which is why exactly two are counted.
            Assert.That(plausi("DV"), [Is].True)
            Assert.That(dialogs.Messages, [Is].Empty)
            Assert.That(plausi(""), [Is].False)
            Assert.That(plausi("  "), [Is].False)
            Assert.That(dialogs.Messages, [Has].Count.EqualTo(2).And.All.Contains("kein Dokumenttyp"))
        End Using
    End Sub

    <Test>
    Public Sub SettingsDialogSavesWhatLoadSettingsReadsAndCancelSavesNothing()
        ' After ClearSettings no ShowSettingsButton value is stored, and the Word bar still offers
        ' the settings control used below.
        Dim word As New Word.Application("Dokument1")
        Start(word)
        Dim settingsButton = Control(word.CommandBars("Standard"), "DoRIS Add-In Settings")
        Using dialogs As New Dialogs(Sub(form)
                                         Dialogs.Type(form, "TextBoxURL", "http://doris:8080/DoRIS")
                                         Dialogs.Type(form, "TextBoxUser", "mueller")
                                         Dialogs.Type(form, "TextBoxPassword", "geheim")
                                         Dialogs.Type(form, "TextBoxDocumentType", "SCHR")
                                         Dialogs.Type(form, "TextBoxDocumentTypeDV", "DV")
                                         Dialogs.Click(form, "ButtonOK")
                                     End Sub)
            settingsButton.Execute()
            Assert.That(dialogs.Forms, [Is].EqualTo({"frmProperties"}))
        End Using
        ' The stored URL comes back with its trailing slash, and the stored Password differs from
        ' the typed one while DecPwd returns it.
        Assert.That(DoRISSettings.loadSettings(False, False), [Is].True)
        Assert.That({DoRISSettings.Url, DoRISSettings.UserName, DoRISSettings.DecPwd, DoRISSettings.DocumentTypeDD, DoRISSettings.DocumentTypeDV},
                    [Is].EqualTo({"http://doris:8080/DoRIS/", "mueller", "geheim", "SCHR", "DV"}))
        Assert.That(DoRISSettings.Password, [Is].Not.EqualTo("geheim"))
        ' The case-file button on the already running Word bar becomes visible after saving,
        ' without a new start.
        Assert.That(Control(word.CommandBars("Standard"), "Neuer DoRIS Vorgang").Visible, [Is].True)

        ' A user name is typed before Cancel, so the reload proves the dialog discarded it and
        ' mueller remains.
        Using dialogs As New Dialogs(Sub(form)
                                         Dialogs.Type(form, "TextBoxUser", "weber")
                                         Dialogs.Click(form, "ButtonCancel")
                                     End Sub)
            settingsButton.Execute()
        End Using
        DoRISSettings.loadSettings(False, False)
        Assert.That(DoRISSettings.UserName, [Is].EqualTo("mueller"))
    End Sub

End Class
