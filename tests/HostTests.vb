Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The add-in as the Office host stand-in starts it: its buttons, and the host events they follow.
''' </summary>
Public Class HostTests
    Inherits AddInTests

    ''' <summary>
    ''' Captions of the three DoRIS buttons in bar order, used for the Outlook explorer, the
    ''' inspector and the context menus; the document hosts show a different third caption, so their
    ''' test spells out its own list.
    ''' </summary>
    Private Shared ReadOnly DoRISButtons() As String = {"Neues DoRIS Schriftstück", "Neuer DoRIS Vorgang", "Neues DoRIS Schriftstück in Vorgang"}

    ''' <summary>
    ''' Each call builds a new Outlook application and starts the add-in in it through the shared
    ''' Start, so any settings must be written before the call to be seen at start.
    ''' </summary>
    Private Shared Function StartOutlook() As Outlook.Application
        Dim outlook As New Outlook.Application
        Start(outlook)
        Return outlook
    End Function

    <Test>
    Public Sub OutlookStartShowsCaseFileButtonsOnlyWithACaseFileType()
        ' With ShowSettingsButton False the settings control is still created and appears among
        ' the captions, but it stays invisible.
        Setting("ShowSettingsButton", "False")
        Dim bar As CommandBar = StartOutlook().ActiveExplorer().CommandBars("Standard")
        Assert.That(Captions(bar), [Is].EqualTo({"DoRIS Webclient"}.Concat(DoRISButtons).Concat({"DoRIS Add-In Settings"})))
        ' Without DocumentTypeDV only the first button is visible and both case-file buttons stay
        ' hidden.
        Assert.That(DoRISButtons.Select(Function(caption) Control(bar, caption).Visible), [Is].EqualTo({True, False, False}))
        Assert.That(Control(bar, "DoRIS Add-In Settings").Visible, [Is].False)

        ' The new setting is checked on a second, new Outlook start rather than on the bar of the
        ' first one.
        Setting("DocumentTypeDV", "DV")
        bar = StartOutlook().ActiveExplorer().CommandBars("Standard")
        Assert.That(DoRISButtons.Select(Function(caption) Control(bar, caption).Visible), [Is].EqualTo({True, True, True}))
    End Sub

    <TestCase("Microsoft.Office.Interop.Word.Application")>
    <TestCase("Microsoft.Office.Interop.Excel.Application")>
    <TestCase("Microsoft.Office.Interop.PowerPoint.Application")>
    Public Sub DocumentHostStartPutsTheDoRISButtonsOnTheStandardBar(ByVal applicationType As String)
        Dim application As Object = Activator.CreateInstance(GetType(Host).Assembly.GetType(applicationType), "Dokument1")
        Start(application)
        Assert.That(Captions(application.CommandBars("Standard")), [Is].EqualTo({"DoRIS Webclient", "Neues DoRIS Schriftstück", "Neuer DoRIS Vorgang", "Neues DoRIS Schriftstück in DoRIS Vorgang", "DoRIS Add-In Settings"}))
    End Sub

    <Test>
    Public Sub ButtonsAreEnabledForExactlyOneMailAndHiddenOutsideMailFolders()
        Setting("DocumentTypeDV", "DV")
        Dim outlook As Outlook.Application = StartOutlook()
        Dim explorer As Outlook.Explorer = outlook.ActiveExplorer()
        Dim bar As CommandBar = explorer.CommandBars("Standard")
        ' Both functions end in ToList, so each call reads the controls' state at that moment,
        ' after the latest selection or folder change.
        Dim enabled As Func(Of IEnumerable(Of Boolean)) = Function() DoRISButtons.Select(Function(caption) Control(bar, caption).Enabled).ToList()
        Dim visible As Func(Of IEnumerable(Of Boolean)) = Function() DoRISButtons.Select(Function(caption) Control(bar, caption).Visible).ToList()

        ' Exactly one selected mail enables the buttons; two mails or an empty selection disable
        ' all three.
        explorer.SelectItems(Mail())
        Assert.That(enabled(), [Is].EqualTo({True, True, True}))
        explorer.SelectItems(Mail(), Mail())
        Assert.That(enabled(), [Is].EqualTo({False, False, False}))
        explorer.SelectItems()
        Assert.That(enabled(), [Is].EqualTo({False, False, False}))

        ' Visibility follows the current folder: the calendar hides the buttons, and going back to
        ' the inbox shows them again.
        explorer.SwitchFolder(explorer.Calendar)
        Assert.That(visible(), [Is].EqualTo({False, False, False}))
        explorer.SwitchFolder(explorer.Inbox)
        Assert.That(visible(), [Is].EqualTo({True, True, True}))
    End Sub

    <Test>
    Public Sub OpenedMailGetsTheThreeButtons()
        Setting("DocumentTypeDV", "DV")
        ' A mail window opened after start gets only the three DoRIS buttons, without the web
        ' client or settings controls.
        Dim inspector As Outlook.Inspector = StartOutlook().OpenInspector(Mail())
        Dim bar As CommandBar = inspector.CommandBars("Standard")
        Assert.That(Captions(bar), [Is].EqualTo(DoRISButtons))
        Assert.That(DoRISButtons.Select(Function(caption) Control(bar, caption).Enabled), [Is].EqualTo({True, True, True}))
    End Sub

    <Test>
    Public Sub ContextMenusGetTheDoRISEntriesForExactlyOneMailOrAttachment()
        ' No DocumentTypeDV is set here, and only captions are compared, not visibility.
        Dim outlook As Outlook.Application = StartOutlook()
        Dim item As Outlook.MailItem = Mail()
        outlook.ActiveExplorer().SelectItems(item)
        Assert.That(Captions(outlook.ShowItemContextMenu()), [Is].EqualTo(DoRISButtons))
        outlook.ActiveExplorer().SelectItems(item, Mail())
        Assert.That(Captions(outlook.ShowItemContextMenu()), [Is].Empty)

        ' A selection of a single attachment yields the DoRIS entries, while the whole attachment
        ' collection of the sample mail as the selection yields none.
        Assert.That(Captions(outlook.ShowAttachmentContextMenu(New Outlook.AttachmentSelection(item.Attachments(0)))), [Is].EqualTo(DoRISButtons))
        Assert.That(Captions(outlook.ShowAttachmentContextMenu(New Outlook.AttachmentSelection(item.Attachments.ToArray()))), [Is].Empty)
    End Sub

    <Test>
    Public Sub OptionsDialogGetsTheDoRISPage()
        ' The options dialog gets exactly one page from the add-in, keyed by the settings caption
        ' and holding an optionPage.
        Dim pages As Outlook.PropertyPages = StartOutlook().ShowOptions()
        Assert.That(pages.Pages.Select(Function(page) page.Key), [Is].EqualTo({"DoRIS Add-In Settings"}))
        Assert.That(pages.Pages(0).Value, [Is].InstanceOf(Of optionPage))
    End Sub

    <Test>
    Public Sub ShutdownRemovesEveryDoRISControl()
        Dim outlook As New Outlook.Application
        ' Start is called directly because the returned add-in instance is needed for StopAddIn.
        Dim addIn As Extensibility.IDTExtensibility2 = Start(outlook)
        ' The inspector is opened before shutdown, so stopping must clean its bar as well as the
        ' explorer's.
        Dim inspector As Outlook.Inspector = outlook.OpenInspector(Mail())
        Host.StopAddIn(addIn)
        Assert.That(Captions(outlook.ActiveExplorer().CommandBars("Standard")), [Is].Empty)
        Assert.That(Captions(inspector.CommandBars("Standard")), [Is].Empty)
    End Sub

    <Test>
    Public Sub StartShowsTheLoginScreenWhenAskedAndKeepsItsAnswer()
        Setting("ShowLoginScreen", "True")
        ' The handler fills in frmLogin and presses OK; Host.StartAddIn is called inside this
        ' Dialogs scope so that this handler answers the form.
        Using dialogs As New Dialogs(Sub(form)
                                         Dialogs.Type(form, "TextBoxUser", "mueller")
                                         Dialogs.Type(form, "TextBoxPassword", "geheim")
                                         Dialogs.Click(form, "ButtonOK")
                                     End Sub)
            Host.StartAddIn(New Outlook.Application)
            Assert.That(dialogs.Forms, [Is].EqualTo({"frmLogin"}))
        End Using
        ' Reloading with loadSettings reads the store again, showing that the name and the
        ' decrypted password were kept.
        Assert.That(DoRISSettings.loginRegistered, [Is].True)
        DoRISSettings.loadSettings(False, False)
        Assert.That({DoRISSettings.UserName, DoRISSettings.DecPwd}, [Is].EqualTo({"mueller", "geheim"}))
    End Sub

End Class
