Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The filing jobs end to end: the add-in in the Office host stand-in, the DoRIS server stand-in
''' on a free local port, the browser stand-in on PATH.
''' </summary>
Public Class FilingTests
    Inherits AddInTests

    ''' <summary>
    ''' Built afresh for each test; every read or edit of its Tables takes a lock on the table
    ''' dictionary itself.
    ''' </summary>
    Private server As DoRISServer.Server
    ''' <summary>
    ''' Base address ending in /DoRIS/; it is written to the URL setting, and one test appends a
    ''' page path to it.
    ''' </summary>
    Private url As String

    <SetUp>
    Public Sub StartServer()
        ' Binding to port 0 makes the system choose a free port; the probe is stopped at once so
        ' that the server can bind that number.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        ' The sample data loaded here is what every count below starts from: four archive rows
        ' exist before a test files anything.
        server = New DoRISServer.Server(IO.Path.Combine(Repository, "stubs", "DoRISServer", "doris-data.txt"))
        server.Start(port)
        url = "http://localhost:" & port & "/DoRIS/"
        Environment.SetEnvironmentVariable("PATH", IO.Path.Combine(Repository, "stubs", "bin") & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Setting("URL", url)
        Setting("UserName", "mueller")
        ' The password is stored the way RndCrypt produces it with this key; the wrong-password
        ' test stores a different word the same way.
        Setting("Password", RndCrypt("geheim", "DoRIS/MIRES"))
        ' New case files get this type, so a new case file's TEMPLATE is asserted to be DV;
        ' clearing it must stop a new case file.
        Setting("DocumentTypeDV", "DV")
    End Sub

    <TearDown>
    Public Sub StopServer()
        ' Stopped after each test so that the next SetUp can start a new server on its own port.
        server.Stop()
    End Sub

    ''' <summary>
    ''' Copies the rows under the lock, so callers count and search a snapshot rather than a list
    ''' the server may still be changing.
    ''' </summary>
    Private Function Archive() As List(Of Dictionary(Of String, String))
        SyncLock server.Tables
            Return server.Tables("archive").ToList()
        End SyncLock
    End Function

    ''' <summary>The records made since the sample data, once count of them stand (the browser stand-in runs on its own).</summary>
    Private Function NewRecords(ByVal count As Integer) As List(Of Dictionary(Of String, String))
        Dim deadline As Date = Now.AddSeconds(10)
        While Archive().Count < 4 + count AndAlso Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        ' Drops the four sample rows; after a timeout this can hold fewer than count records, so
        ' the caller's Single or count then fails.
        Return Archive().Skip(4).ToList()
    End Function

    Private Function Row(ByVal rownumber As String) As Dictionary(Of String, String)
        ' Single throws when no row, or more than one row, carries the number.
        Return Archive().Single(Function(record) record("ROWNUMBER") = rownumber)
    End Function

    Private Function StartOutlookWithMail() As Outlook.Application
        Dim outlook As New Outlook.Application
        ' Start connects the add-in; the mail is then selected so that a filing button finds
        ' exactly one selected item.
        Start(outlook)
        outlook.ActiveExplorer().SelectItems(Mail())
        Return outlook
    End Function

    Private Shared Function Click(ByVal bar As CommandBar, ByVal caption As String, Optional ByVal answer As Action(Of Form) = Nothing) As Dialogs
        ' Dialogs is created before Execute so that its timer is already running when Execute
        ' blocks in a modal dialog; its Messages and Forms remain readable after it is disposed.
        Using dialogs As New Dialogs(answer)
            Control(bar, caption).Execute()
            Return dialogs
        End Using
    End Function

    Private Function FileText(ByVal record As Dictionary(Of String, String)) As String
        ' Decodes the stored bytes as UTF-8; the binary test compares the raw bytes instead.
        Return Text.Encoding.UTF8.GetString(server.Files(record("ROWNUMBER")))
    End Function

    <Test>
    Public Sub OutlookFilesTheSelectedMailAsANewDocument()
        Dim bar As CommandBar = StartOutlookWithMail().ActiveExplorer().CommandBars("Standard")
        ' An empty Messages list means that no message box opened while filing.
        Assert.That(Click(bar, "Neues DoRIS Schriftstück").Messages, [Is].Empty)
        Dim document As Dictionary(Of String, String) = NewRecords(1).Single()
        Assert.That({document("DOKINH"), document("URHEBNAM"), document("URHEBAM"), document("TEMPLATE")}, [Is].EqualTo({"Anfrage Bauantrag Lindenstrasse 4", "Bernd Schmidt", "14.12.2026", "DD"}))
        Assert.That(FileText(document), [Is].EqualTo(Mail().Source))
    End Sub

    ''' <summary>
    ''' The add-in must reach the server whether the URL setting is the base path or a page below
    ''' it.
    ''' </summary>
    <TestCase(""), TestCase("af/jsp/doristable.jsp?View=Main")>
    Public Sub OutlookFilesTheSelectedMailInANewCaseFile(ByVal page As String)
        Setting("URL", url & page)
        Dim bar As CommandBar = StartOutlookWithMail().ActiveExplorer().CommandBars("Standard")
        Assert.That(Click(bar, "Neuer DoRIS Vorgang").Messages, [Is].Empty)
        ' A new case file makes two records; they are told apart by TYP rather than by order.
        Dim records As List(Of Dictionary(Of String, String)) = NewRecords(2)
        Dim document As Dictionary(Of String, String) = records.Single(Function(record) record("TYP") = "Schriftstück")
        Dim caseFile As Dictionary(Of String, String) = records.Single(Function(record) record("TYP") = "Vorgang")
        ' The case file's VDOCS holding the document's GUID is what links the document into it.
        Assert.That({document("DOKINH"), caseFile("AKTEINH"), caseFile("TEMPLATE"), caseFile("VDOCS")}, [Is].EqualTo({"Anfrage Bauantrag Lindenstrasse 4", "Anfrage Bauantrag Lindenstrasse 4", "DV", document("GUID")}))
        Assert.That(FileText(document), [Is].EqualTo(Mail().Source))
    End Sub

    <Test>
    Public Sub OutlookFilesTheSelectedMailIntoAChosenCaseFileOfTheUserOrTheAbsentTheyDeputiseFor()
        Dim listed As New List(Of String)
        Dim bar As CommandBar = StartOutlookWithMail().ActiveExplorer().CommandBars("Standard")
        ' The answer records every row number the find dialog lists, then picks the row of case
        ' file 2; if "2" is missing, IndexOf gives -1, the lookup throws, and Dialogs records that
        ' message in Forms.
        Dim dialogs As Dialogs = Click(bar, "Neues DoRIS Schriftstück in Vorgang",
            Sub(form)
                Dim grid As DataGridView = form.Controls("DataGridView1")
                For Each gridRow As DataGridViewRow In grid.Rows
                    listed.Add(gridRow.Cells("ROWNUMBER").Value)
                Next
                grid.CurrentCell = grid.Rows(listed.IndexOf("2")).Cells(0)
                Dialogs.Click(form, "ButtonOK")
            End Sub)
        ' Exactly one dialog opened and its answer did not throw, since a thrown message would be
        ' appended here.
        Assert.That(dialogs.Forms, [Is].EqualTo({"frmFind"}))
        ' Order-free: both the user's case file and the one of the absent colleague must be
        ' offered.
        Assert.That(listed, [Is].EquivalentTo({"1", "2"}))
        Dim document As Dictionary(Of String, String) = NewRecords(1).Single()
        ' Case file 2's VDOCS now holds the new document's GUID.
        Assert.That({document("DOKINH"), document("AKTEINH"), Row("2")("VDOCS")}, [Is].EqualTo({"Anfrage Bauantrag Lindenstrasse 4", "Widerspruch Gebuehrenbescheid", document("GUID")}))
    End Sub

    <Test>
    Public Sub OutlookFilesTheSelectedMailFromItsContextMenu()
        ' ShowItemContextMenu raises ItemContextMenuDisplay, so the returned bar holds the
        ' controls the add-in added to it.
        Dim menu As CommandBar = StartOutlookWithMail().ShowItemContextMenu()
        Assert.That(Click(menu, "Neues DoRIS Schriftstück").Messages, [Is].Empty)
        Assert.That(NewRecords(1).Single()("DOKINH"), [Is].EqualTo("Anfrage Bauantrag Lindenstrasse 4"))
    End Sub

    <Test>
    Public Sub OpenedMailIsFiledFromItsInspector()
        Dim outlook As New Outlook.Application
        Start(outlook)
        ' OpenInspector raises NewInspector before it returns, so the add-in's bar is already in
        ' this inspector's CommandBars; nothing is selected in the explorer.
        Dim bar As CommandBar = outlook.OpenInspector(Mail()).CommandBars("Standard")
        Assert.That(Click(bar, "Neues DoRIS Schriftstück").Messages, [Is].Empty)
        Assert.That(NewRecords(1).Single()("DOKINH"), [Is].EqualTo("Anfrage Bauantrag Lindenstrasse 4"))
    End Sub

    Private Shared Function StartDocumentHost(ByVal applicationType As String, ByVal file As String) As Object
        Dim application As Object = Activator.CreateInstance(GetType(Host).Assembly.GetType("Microsoft.Office.Interop." & applicationType & ".Application"), file)
        Start(application)
        Return application
    End Function

    ''' <summary>
    ''' The three filing buttons of the document hosts; ValueSource runs the binary and
    ''' unsaved-edits tests once for each.
    ''' </summary>
    Private Shared ReadOnly DocumentButtons() As String = {"Neues DoRIS Schriftstück", "Neuer DoRIS Vorgang", "Neues DoRIS Schriftstück in DoRIS Vorgang"}

    Private Shared Sub ChooseCaseFile1(ByVal form As Form)
        Dim grid As DataGridView = form.Controls("DataGridView1")
        ' Picks case file 1 by its ROWNUMBER cell, whatever the row order; Single throws when it
        ' is not listed, and Dialogs records that.
        grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).Single(Function(gridRow) gridRow.Cells("ROWNUMBER").Value = "1").Cells(0)
        Dialogs.Click(form, "ButtonOK")
    End Sub

    ''' <summary>Files the active document with a button, into case file 1 where one is asked for; the new document's record.</summary>
    Private Function FileActiveDocument(ByVal application As Object, ByVal caption As String) As Dictionary(Of String, String)
        ' ChooseCaseFile1 is given for every caption, but it is called only if a dialog actually
        ' opens.
        Assert.That(Click(application.CommandBars("Standard"), caption, AddressOf ChooseCaseFile1).Messages, [Is].Empty)
        ' The case file has no stored file, so for "Neuer DoRIS Vorgang" the document is the one
        ' of the two records whose ROWNUMBER is a key of server.Files.
        Return NewRecords(If(caption = "Neuer DoRIS Vorgang", 2, 1)).Single(Function(record) server.Files.ContainsKey(record("ROWNUMBER")))
    End Function

    Private Shared Function SavedFile(ByVal name As String) As String
        ' Creates Ablage under the temp folder if it is missing and overwrites any earlier file;
        ' the file must exist, or the host's document has an empty Path and counts as never saved.
        Dim file As String = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "Ablage")).FullName, name)
        IO.File.WriteAllText(file, "Inhalt von " & name)
        Return file
    End Function

    <TestCase("Word", "Bauantrag.docx"), TestCase("Excel", "Kostenaufstellung.xlsx"), TestCase("PowerPoint", "Vortrag.pptx")>
    Public Sub DocumentHostFilesTheActiveDocumentAsANewDocument(ByVal applicationType As String, ByVal name As String)
        Dim application As Object = StartDocumentHost(applicationType, SavedFile(name))
        Assert.That(Click(application.CommandBars("Standard"), "Neues DoRIS Schriftstück").Messages, [Is].Empty)
        Dim document As Dictionary(Of String, String) = NewRecords(1).Single()
        ' DOKINH is the file name without its extension, so "Bauantrag.docx" gives "Bauantrag".
        Assert.That({document("DOKINH"), document("URHEBNAM"), FileText(document)}, [Is].EqualTo({IO.Path.GetFileNameWithoutExtension(name), "Anna Mueller", "Inhalt von " & name}))
    End Sub

    <TestCase("Word", "Bauantrag.docx"), TestCase("Excel", "Kostenaufstellung.xlsx"), TestCase("PowerPoint", "Vortrag.pptx")>
    Public Sub DocumentHostFilesTheActiveDocumentInANewCaseFile(ByVal applicationType As String, ByVal name As String)
        Dim application As Object = StartDocumentHost(applicationType, SavedFile(name))
        Assert.That(Click(application.CommandBars("Standard"), "Neuer DoRIS Vorgang").Messages, [Is].Empty)
        Dim records As List(Of Dictionary(Of String, String)) = NewRecords(2)
        Dim document As Dictionary(Of String, String) = records.Single(Function(record) record("TYP") = "Schriftstück")
        Dim caseFile As Dictionary(Of String, String) = records.Single(Function(record) record("TYP") = "Vorgang")
        Assert.That({FileText(document), caseFile("AKTEINH"), caseFile("TEMPLATE"), caseFile("VDOCS")}, [Is].EqualTo({"Inhalt von " & name, IO.Path.GetFileNameWithoutExtension(name), "DV", document("GUID")}))
    End Sub

    <TestCase("Word", "Bauantrag.docx"), TestCase("Excel", "Kostenaufstellung.xlsx"), TestCase("PowerPoint", "Vortrag.pptx")>
    Public Sub DocumentHostFilesTheActiveDocumentIntoAChosenCaseFile(ByVal applicationType As String, ByVal name As String)
        Dim application As Object = StartDocumentHost(applicationType, SavedFile(name))
        Click(application.CommandBars("Standard"), "Neues DoRIS Schriftstück in DoRIS Vorgang", AddressOf ChooseCaseFile1)
        Dim document As Dictionary(Of String, String) = NewRecords(1).Single()
        ' This AKTEINH is case file 1's in the sample data.
        Assert.That({FileText(document), document("AKTEINH"), Row("1")("VDOCS")}, [Is].EqualTo({"Inhalt von " & name, "Bauantrag Lindenstrasse 4", document("GUID")}))
    End Sub

    <Test>
    Public Sub DocumentHostFilesABinaryFileByteForByte(<ValueSource(NameOf(DocumentButtons))> ByVal caption As String)
        ' A PDF's first two lines: its version, then the marker of binary content.
        Dim pdf() As Byte = {&H25, &H50, &H44, &H46, &H2D, &H31, &H2E, &H34, &HA, &H25, &HE2, &HE3, &HCF, &HD3, &HA}
        Dim file As String = SavedFile("Scan.pdf")
        ' SavedFile's text is overwritten with the raw bytes; comparing them with what the server
        ' stored catches any re-encoding, and the Word host serves all three buttons.
        IO.File.WriteAllBytes(file, pdf)
        Assert.That(server.Files(FileActiveDocument(StartDocumentHost("Word", file), caption)("ROWNUMBER")), [Is].EqualTo(pdf))
    End Sub

    <Test>
    Public Sub DocumentHostFilesTheEditsNotYetSaved(<Values("Word", "Excel", "PowerPoint")> ByVal applicationType As String, <ValueSource(NameOf(DocumentButtons))> ByVal caption As String)
        Dim application As Object = StartDocumentHost(applicationType, SavedFile("Entwurf.txt"))
        ' CallByName fetches the host's active document, whose property name differs per host;
        ' setting UnsavedText makes Saved false, so the filed content must be this text, which
        ' Save writes over the file's text on disk because the file exists.
        CallByName(application, If(applicationType = "Word", "ActiveDocument", If(applicationType = "Excel", "ActiveWorkbook", "ActivePresentation")), CallType.Get).UnsavedText = "Entwurf, zuletzt geaendert"
        Assert.That(FileText(FileActiveDocument(application, caption)), [Is].EqualTo("Entwurf, zuletzt geaendert"))
    End Sub

    ''' <summary>Opens the settings dialog and loads the user's settings from the server; the messages on the way.</summary>
    Private Shared Function LoadUserSettings(ByVal user As String, ByVal password As String) As List(Of String)
        Dim application As Object = StartDocumentHost("Word", SavedFile("Bauantrag.docx"))
        ' The answer fills in the settings dialog and loads the settings; the dialog is then
        ' closed by Dialogs if it is still open, and an empty list means no message box appeared.
        Return Click(application.CommandBars("Standard"), "DoRIS Add-In Settings",
            Sub(form)
                Dialogs.Type(form, "TextBoxUser", user)
                Dialogs.Type(form, "TextBoxPassword", password)
                Dialogs.Click(form, "ButtonLoadUserSettings")
            End Sub).Messages
    End Function

    <Test>
    Public Sub LoadingTheUserSettingsFetchesThemFromTheServer()
        Assert.That(LoadUserSettings("schmidt", "passwort"), [Is].Empty)
        ' VB's GetSetting reads what the add-in stored under this application name and section;
        ' the expected values are the server's data for this user.
        Assert.That({"UserName", "UserRefId", "UserGroup", "FunctionRefId", "wfRow", "wfCaption", "wfOrder", "wfSize"}.Select(Function(key) GetSetting("MIRES Outlook AddIn", "Application", key)),
                    [Is].EqualTo({"schmidt", "102", "SB", "11", "ERFAM,AKTEINH,GZAKTE,ROWNUMBER", "Datum,Vorgangsinhalt,GZ,Rownumber", "URHEBAM", "1150,3590,1150,1150"}))
    End Sub

    <Test>
    Public Sub LoadingTheUserSettingsOfAUserWithoutAViewKeepsTheDefaultView()
        SyncLock server.Tables
            ' Removes the view rows of function 12, so this user has no view on the server.
            server.Tables("userselements").RemoveAll(Function(row) row("functionrefid") = "12")
        End SyncLock
        Assert.That(LoadUserSettings("weber", "weber1"), [Is].Empty)
        ' Reloads the stored settings into DoRISSettings so that its fields can be asserted.
        DoRISSettings.loadSettings(False, False)
        Assert.That({DoRISSettings.userRefId, DoRISSettings.FunctionRefId, DoRISSettings.wfRow}, [Is].EqualTo({"103", "12", "ERFAM,AKTEINH,VSTATUS,URHEBNAM,GZAKTE,ROWNUMBER"}))
    End Sub

    <Test>
    Public Sub NoMailSelectedFilesNothing()
        Dim outlook As New Outlook.Application
        Start(outlook)
        Assert.That(Click(outlook.ActiveExplorer().CommandBars("Standard"), "Neues DoRIS Schriftstück").Messages, [Is].EqualTo({"Es ist keine E-Mail ausgewählt"}))
        ' Still only the four sample rows: nothing was filed.
        Assert.That(Archive(), [Has].Count.EqualTo(4))
    End Sub

    <Test>
    Public Sub DocumentNeverSavedIsNotFiled()
        ' Dokument1 names no existing file, so Path is "" and the add-in refuses; this holds only
        ' while no file of that name exists in the working directory.
        Dim application As Object = StartDocumentHost("Word", "Dokument1")
        Assert.That(Click(application.CommandBars("Standard"), "Neues DoRIS Schriftstück").Messages, [Is].EqualTo({"Dokument wurde noch nicht gespeichert und kann daher nicht in DoRIS übernommen werden."}))
        Assert.That(Archive(), [Has].Count.EqualTo(4))
    End Sub

    <Test>
    Public Sub IncompleteSettingsOpenTheSettingsDialog()
        ' An empty password makes the add-in open its settings dialog instead of filing.
        Setting("Password", "")
        Dim bar As CommandBar = StartOutlookWithMail().ActiveExplorer().CommandBars("Standard")
        Assert.That(Click(bar, "Neues DoRIS Schriftstück").Forms, [Is].EqualTo({"frmProperties"}))
        Assert.That(Archive(), [Has].Count.EqualTo(4))
    End Sub

    <Test>
    Public Sub WrongPasswordEndsANewCaseFileInTheConnectionMessageAndTheSettingsDialog()
        Setting("Password", RndCrypt("falsch", "DoRIS/MIRES"))
        Setting("UserRefId", "101")
        Dim bar As CommandBar = StartOutlookWithMail().ActiveExplorer().CommandBars("Standard")
        Dim dialogs As Dialogs = Click(bar, "Neuer DoRIS Vorgang")
        ' Single fails if a second message box appeared before the settings dialog.
        Assert.That(dialogs.Messages.Single(), [Does].StartWith("Die Verbindung zum Server ist fehlerhaft!"))
        Assert.That(dialogs.Forms, [Is].EqualTo({"frmProperties"}))
        Assert.That(Archive(), [Has].Count.EqualTo(4))
    End Sub

    <Test>
    Public Sub NoCaseFileTypeStopsANewCaseFile()
        Dim bar As CommandBar = StartOutlookWithMail().ActiveExplorer().CommandBars("Standard")
        ' Cleared only after Outlook has started, so the add-in must read this setting at the time
        ' of the click.
        Setting("DocumentTypeDV", "")
        Assert.That(Click(bar, "Neuer DoRIS Vorgang").Messages.Single(), [Does].Contain("kein Dokumenttyp"))
        Assert.That(Archive(), [Has].Count.EqualTo(4))
    End Sub

End Class
