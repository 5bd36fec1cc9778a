' Connects an Outlook session to a DoRIS web service. It adds three command bar buttons to the
' main explorer window and the same three to each mail inspector's Standard bar, and turns a click
' into a document or process request for one mail. init must run first: it creates the
' Webservice_Outlook instance, hooks the application, explorer and inspector events, and sets the
' captions that the inspector code later matches on. Explorer buttons act on SelectedMailItem,
' which HandleSelectionChange refreshes on every selection or folder change, while inspector
' buttons read the open inspector's current item. Each action reloads settings, checks document
' types with plausi, then calls the web service and opens the properties form if that call fails;
' closeMe deletes the buttons and releases the service, the selected mail and the application,
' explorer and inspector objects.
Imports Microsoft.Office.Core
Imports Microsoft.Office
Imports System.Windows.Forms

Partial Class Connect_Outlook
    Implements Connect_Interface
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to this application; closeMe assigns
    ''' Nothing, which also detaches those handlers.
    ''' </summary>
    Private WithEvents objOLApplication As Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' Only the explorer that was active when init ran is tracked; its selection and folder events
    ''' drive the explorer buttons.
    ''' </summary>
    Private WithEvents objOLActiveExplorer As Microsoft.Office.Interop.Outlook.Explorer
    ''' <summary>
    ''' Raises NewInspector for each window that opens, and that is where the inspector buttons are
    ''' found or created.
    ''' </summary>
    Private WithEvents objOLInspectors As Microsoft.Office.Interop.Outlook.Inspectors
    ''' <summary>
    ''' Explorer buttons, found by Tag in addButtons; their clicks act on SelectedMailItem.
    ''' </summary>
    Private WithEvents newDocumentButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents newProcessFileButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents addProcessFileButton As Microsoft.Office.Core.CommandBarButton
    ''' <summary>
    ''' Inspector buttons, found by caption on an inspector's Standard bar; each new inspector
    ''' overwrites these references, so they point at the most recently opened window's buttons.
    ''' </summary>
    Private WithEvents newDocumentMailButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents newProcessFileMailButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents addProcessFileMailButton As Microsoft.Office.Core.CommandBarButton
    ''' <summary>
    ''' Context menu buttons; they are not declared WithEvents, so no click handler in this class
    ''' attaches to them.
    ''' </summary>
    Dim newDocumentContextButton As Microsoft.Office.Core.CommandBarButton = Nothing
    Dim newProcessFileContextButton As Microsoft.Office.Core.CommandBarButton = Nothing
    Dim addProcessFileContextButton As Microsoft.Office.Core.CommandBarButton = Nothing
    ''' <summary>
    ''' The single mail selected in the explorer, or Nothing when zero or several items, a non-mail
    ''' item or a non-mail folder is selected; it is reset on every selection change.
    ''' </summary>
    Dim SelectedMailItem As Microsoft.Office.Interop.Outlook.MailItem
    ''' <summary>
    ''' Created in init and released in closeMe; every action calls the web service through it, so
    ''' an action that runs before init fails on a null reference.
    ''' </summary>
    Dim webserviceOutlook As Webservice_Outlook

    ''' <summary>
    ''' Only a right-click on exactly one mail item gets the extra context entries; multi-selections
    ''' and non-mail items keep Outlook's default menu.
    ''' </summary>
    Private Sub objOLApplication_ItemContextMenuDisplay(ByVal CommandBar As Microsoft.Office.Core.CommandBar, ByVal Selection As Microsoft.Office.Interop.Outlook.Selection) Handles objOLApplication.ItemContextMenuDisplay
        If Selection.Count <> 1 Then Exit Sub
        If Selection.Item(1).Class <> Microsoft.Office.Interop.Outlook.OlObjectClass.olMail Then Exit Sub
        addContextMenu(CommandBar)
    End Sub

    ''' <summary>
    ''' Registers the add-in's settings page in Outlook's Options dialog under SettingsCaption; a
    ''' failure is only reported and does not stop Outlook from showing the dialog.
    ''' </summary>
    Private Sub objOLApplication_OptionsPagesAdd(ByVal pages As Microsoft.Office.Interop.Outlook.PropertyPages) Handles objOLApplication.OptionsPagesAdd
        Try

            pages.Add(New optionPage, mainModul.SettingsCaption)
        Catch ex As Exception
            MsgBox("Error on OptionsPagesAdd! Line: " & 229 & " " & vbNewLine & vbNewLine & ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical, header)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the inspector's command bar named Standard. For each of the three actions it reuses a
    ''' control whose caption already matches or adds a new one, so reopened windows do not collect
    ''' duplicate buttons. Visibility follows hasDoc and hasWF, and the buttons are enabled only
    ''' when the inspector shows a mail. Because of On Error Resume Next, a failing COM call is
    ''' skipped and the routine carries on with the next step.
    ''' </summary>
    Private Sub objOLInspectors_NewInspector(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector) Handles objOLInspectors.NewInspector
        Dim number As Integer
        Dim i As Integer
        Dim tmpBar As Microsoft.Office.Core.CommandBar = Nothing
        On Error Resume Next
2:          If Inspector Is Nothing Then Exit Sub
3:          number = 0
4:          number = Inspector.CommandBars.Count
        ' There is no Exit For here: if several bars are named Standard, the last one wins.
        For i = 1 To number
5:              If Inspector.CommandBars.Item(i).Name = "Standard" Then
6:                  tmpBar = Inspector.CommandBars.Item(i)
7:              End If
        Next
8:          newDocumentMailButton = Nothing
9:          If Not tmpBar Is Nothing Then
10:             number = tmpBar.Controls.Count
            ' Buttons already on this bar are matched by caption, because this code sets no Tag on
            ' inspector buttons.
            For i = 1 To number
11:                 If newDocumentCaption = tmpBar.Controls.Item(i).Caption Then
12:                     newDocumentMailButton = tmpBar.Controls.Item(i)
                    Exit For
13:                 End If
            Next
14:             tmpBar.Visible = True
15:             If newDocumentMailButton Is Nothing Then
17:                 newDocumentMailButton = tmpBar.Controls.Add(MsoControlType.msoControlButton)
19:                 newDocumentMailButton.Caption = newDocumentCaption
20:                 newDocumentMailButton.TooltipText = newDocumentToolTip
21:                 newDocumentMailButton.Visible = DoRISSettings.hasDoc
22:                 newDocumentMailButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
23:                 newDocumentMailButton.FaceId = faceIdNewDoc
24:             Else
25:                 newDocumentMailButton.Visible = DoRISSettings.hasDoc
            End If
            ' The reference is cleared before the search so that a button from a previously opened
            ' inspector is not treated as present on this bar.
            newProcessFileMailButton = Nothing
            ' The count is read again here because adding the document button may have grown the
            ' collection.
            number = tmpBar.Controls.Count
            For i = 1 To number
                If newProcessCaption = tmpBar.Controls.Item(i).Caption Then
                    newProcessFileMailButton = tmpBar.Controls.Item(i)
                    Exit For
                End If
            Next
35:             If newProcessFileMailButton Is Nothing Then
37:                 newProcessFileMailButton = tmpBar.Controls.Add(MsoControlType.msoControlButton)
39:                 newProcessFileMailButton.Caption = newProcessCaption
40:                 newProcessFileMailButton.TooltipText = newProcessToolTip
41:                 newProcessFileMailButton.Visible = DoRISSettings.hasWF
42:                 newProcessFileMailButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
43:                 newProcessFileMailButton.FaceId = faceIdNewProc
44:             Else
45:                 newProcessFileMailButton.Visible = DoRISSettings.hasWF
            End If
            addProcessFileMailButton = Nothing
            For i = 1 To number
                If addProcessCaption = tmpBar.Controls.Item(i).Caption Then
                    addProcessFileMailButton = tmpBar.Controls.Item(i)
                    Exit For
                End If
            Next

55:             If addProcessFileMailButton Is Nothing Then
57:                 addProcessFileMailButton = tmpBar.Controls.Add(MsoControlType.msoControlButton)
59:                 addProcessFileMailButton.Caption = addProcessCaption
60:                 addProcessFileMailButton.TooltipText = addProcessToolTip
61:                 addProcessFileMailButton.Visible = DoRISSettings.hasWF
62:                 addProcessFileMailButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
63:                 addProcessFileMailButton.FaceId = faceIdAddProc
64:             Else
65:                 addProcessFileMailButton.Visible = DoRISSettings.hasWF
            End If

76:             If TypeOf Inspector.CurrentItem Is Microsoft.Office.Interop.Outlook.MailItem Then
77:                 newDocumentMailButton.Enabled = True
                ' The process buttons stay disabled when workflow is off, even when the inspector
                ' shows a mail.
                newProcessFileMailButton.Enabled = DoRISSettings.hasWF
                addProcessFileMailButton.Enabled = DoRISSettings.hasWF
78:             Else
79:                 newDocumentMailButton.Enabled = False
                newProcessFileMailButton.Enabled = False
                addProcessFileMailButton.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Inspector variant: the mail comes from the active inspector rather than the explorer
    ''' selection. If there is no inspector or its item is not a mail, Nothing is passed and
    ''' newDocument reports that no mail is selected.
    ''' </summary>
    Private Sub newDocumentMailButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newDocumentMailButton.Click
        Try
420:            Dim mailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing

422:            If (Not objOLApplication.ActiveInspector() Is Nothing) Then

423:                If (TypeOf objOLApplication.ActiveInspector().CurrentItem() Is Microsoft.Office.Interop.Outlook.MailItem) Then
424:                    mailItem = objOLApplication.ActiveInspector().CurrentItem()
                End If
            End If

            ' A failed action sets CancelDefault so that Outlook skips its own default handling of
            ' the click.
            If Not newDocument(mailItem) Then CancelDefault = True
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when settings load, the DD document type passes plausi and the web service
    ''' accepts the mail. For a Nothing mail it shows a message and falls through without a Return,
    ''' which, like the exception path, leaves the function's default value of False.
    ''' </summary>
    Private Function newDocument(ByVal mailItem) As Boolean

        Try
            If Not mailItem Is Nothing Then
440:                If Not DoRISSettings.loadSettings(True, True) Then Return False
441:                If Not plausi(DoRISSettings.DocumentTypeDD) Then
                    Return False
                End If
442:                If Not webserviceOutlook.newDocument(mailItem) Then
                    ' When the service rejects the mail, the properties form is opened before
                    ' failure is reported.
                    connectMain.showFrmProp()
                    Return False
443:                End If
                Return True
            Else
444:                MsgBox("Es ist keine E-Mail ausgewählt", MsgBoxStyle.Critical, header)
            End If

        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Function

    Private Sub newDocumentButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newDocumentButton.Click
        ' Explorer variant: it acts on the mail that HandleSelectionChange last stored.
        If Not newDocument(SelectedMailItem) Then CancelDefault = True
    End Sub

    Private Sub objOLActiveExplorer_SelectionChange() Handles objOLActiveExplorer.SelectionChange
        HandleSelectionChange(objOLActiveExplorer)
    End Sub

    ''' <summary>
    ''' Rebuilds SelectedMailItem from the explorer, then sets the explorer buttons' visibility by
    ''' folder type and their enabled state by whether a single mail is selected. It does nothing
    ''' until addButtons has created the document button. ActiveExplorer is untyped, so its members
    ''' are resolved at run time.
    ''' </summary>
    Friend Sub HandleSelectionChange(ByVal ActiveExplorer) Implements Connect_Interface.HandleSelectionChange
        If newDocumentButton Is Nothing Then Exit Sub
        On Error GoTo errorLabel
        Dim folder As Microsoft.Office.Interop.Outlook.MAPIFolder
301:        If Not ActiveExplorer Is Nothing Then
302:            SelectedMailItem = Nothing
            ' Reading CurrentFolder can throw; that error is ignored and folder stays Nothing,
            ' which skips the selection step.
            On Error Resume Next
303:            folder = ActiveExplorer.CurrentFolder
            On Error GoTo errorLabel
304:            If Not folder Is Nothing Then

                ' Only folders whose default item type is mail are searched; any other folder
                ' leaves SelectedMailItem as Nothing.
                Select Case folder.DefaultItemType

                    Case Microsoft.Office.Interop.Outlook.OlItemType.olMailItem
                        ' An error while reading the selection jumps to selectionDone, which
                        ' leaves SelectedMailItem as Nothing instead of showing a message.
                        On Error GoTo selectionDone
306:                        If Not ActiveExplorer.Selection Is Nothing Then
307:                            If ActiveExplorer.Selection.Count = 1 Then
                                ' From here until selectionDone, a failure is reported through
                                ' errorLabel.
                                On Error GoTo errorLabel
308:                                If TypeOf ActiveExplorer.Selection.Item(1) Is Microsoft.Office.Interop.Outlook.MailItem Then
309:                                    SelectedMailItem = ActiveExplorer.Selection.Item(1)
                                End If
                            End If
                        End If
selectionDone:
                End Select
            End If
        End If

        ' From here on, errors are skipped, so errorLabel only reports failures from the selection
        ' step. Example: two mails selected in an inbox give a Count of 2 and a Nothing item, so
        ' all three buttons keep their hasDoc/hasWF visibility but are disabled.
        On Error Resume Next

310:        If Not newDocumentButton Is Nothing Then

311:            If Not ActiveExplorer Is Nothing Then
312:                If Not ActiveExplorer.CurrentFolder Is Nothing Then
313:                    If ActiveExplorer.CurrentFolder.DefaultItemType = Microsoft.Office.Interop.Outlook.OlItemType.olMailItem Then
314:                        newDocumentButton.Visible = DoRISSettings.hasDoc
                        newProcessFileButton.Visible = DoRISSettings.hasWF
                        addProcessFileButton.Visible = DoRISSettings.hasWF
315:                    Else
316:                        newDocumentButton.Visible = False
                        newProcessFileButton.Visible = False
                        addProcessFileButton.Visible = False
                    End If
                End If
            End If
317:            If Not SelectedMailItem Is Nothing Then
318:                If Not newDocumentButton Is Nothing Then newDocumentButton.Enabled = True
                If Not newProcessFileButton Is Nothing Then newProcessFileButton.Enabled = True
                If Not addProcessFileButton Is Nothing Then addProcessFileButton.Enabled = True
319:            Else
320:                If Not newDocumentButton Is Nothing Then newDocumentButton.Enabled = False
                If Not newProcessFileButton Is Nothing Then newProcessFileButton.Enabled = False
                If Not addProcessFileButton Is Nothing Then addProcessFileButton.Enabled = False
            End If
        End If
        Exit Sub
errorLabel:
        MsgBox("Error on HandleSelectionChange! Line: " & Erl() & vbNewLine & Err.Description, MsgBoxStyle.Critical, header)
    End Sub

    ''' <summary>
    ''' Hides only the new-document button while the folder changes; FolderSwitch then runs
    ''' HandleSelectionChange, which sets all three buttons again. Errors end at the empty
    ''' errorLabel without any message.
    ''' </summary>
    Private Sub objOLActiveExplorer_BeforeFolderSwitch(ByVal NewFolder As Object, ByRef Cancel As Boolean) Handles objOLActiveExplorer.BeforeFolderSwitch
        On Error GoTo errorLabel
332:        If Not newDocumentButton Is Nothing Then
333:            newDocumentButton.Visible = False
        End If
        Exit Sub
errorLabel:
    End Sub

    ''' <summary>
    ''' Recomputes button visibility and enabled state for the folder that was just opened.
    ''' </summary>
    Private Sub objOLActiveExplorer_FolderSwitch() Handles objOLActiveExplorer.FolderSwitch
        Try
342:            HandleSelectionChange(objOLActiveExplorer)
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub

    ''' <summary>
    ''' The same context-menu hook for attachments: only a selection of one attachment is passed to
    ''' addContextMenu.
    ''' </summary>
    Private Sub objOLApplication_AttachmentContextMenuDisplay(ByVal CommandBar As Microsoft.Office.Core.CommandBar, ByVal Attachments As Microsoft.Office.Interop.Outlook.AttachmentSelection) Handles objOLApplication.AttachmentContextMenuDisplay
        If Attachments.Count <> 1 Then Exit Sub
        If Attachments.Item(1).Class <> Microsoft.Office.Interop.Outlook.OlObjectClass.olAttachment Then Exit Sub
        addContextMenu(CommandBar)
    End Sub

    ''' <summary>
    ''' Works like newDocument, but also requires DocumentTypeDV to pass plausi and asks the service
    ''' for a new process that holds the mail. Because it uses Or rather than OrElse, both plausi
    ''' checks run even when the first fails. Returns False for a missing mail, a failed check, a
    ''' rejected call or an exception.
    ''' </summary>
    Private Function newProcessFile(ByVal mailItem) As Boolean
        Try
740:            If Not mailItem Is Nothing Then
25:                 If Not DoRISSettings.loadSettings(True, True) Then Return False
26:                 If Not plausi(DoRISSettings.DocumentTypeDD) Or Not plausi(DoRISSettings.DocumentTypeDV) Then
                    Return False
                End If
742:                If Not webserviceOutlook.createNewProcessWithDocument(mailItem) Then
                    connectMain.showFrmProp()
                    Return False
                End If
            Else
744:                MsgBox("Es ist keine E-Mail ausgewählt", MsgBoxStyle.Critical, header)
745:                Return False
            End If
            Return True
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
            Return False
        End Try

    End Function

    Private Sub newProcessFileButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newProcessFileButton.Click
        If Not newProcessFile(SelectedMailItem) Then CancelDefault = True
    End Sub

    ''' <summary>
    ''' Loads settings and checks DocumentTypeDD, then lets the user pick a process through
    ''' selectProcess and sends the mail to it. If selectProcess returns Nothing, nothing is sent
    ''' but the function still returns True, so no CancelDefault is set.
    ''' </summary>
    Private Function addNewDocumentToProcess(ByVal mailItem) As Boolean
        Try
440:            If Not mailItem Is Nothing Then
                Dim tmpVorgangsID As Hashtable
                Try
880:                    If Not DoRISSettings.loadSettings(True, True) Then Return False
882:                    If Not plausi(DoRISSettings.DocumentTypeDD) Then Return False
                Catch ex As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
                    ' Exit Function leaves the function's default value of False as the result.
                    Exit Function
                End Try
                ' The chosen process comes back as a Hashtable, which is passed unchanged to the
                ' web service.
                tmpVorgangsID = connectMain.selectProcess()
                If Not tmpVorgangsID Is Nothing Then
442:                    If Not webserviceOutlook.newDocumentToProcessFile(mailItem, tmpVorgangsID) Then
                        connectMain.showFrmProp()
                        Return False
                    End If
                End If
                Return True
            Else
444:                MsgBox("Es ist keine E-Mail ausgewählt", MsgBoxStyle.Critical, header)
                Return False
            End If

        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
            Return False
        End Try

    End Function

    Private Sub addProcessFileButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles addProcessFileButton.Click
        If Not addNewDocumentToProcess(SelectedMailItem) Then CancelDefault = True
    End Sub

    Private Sub newProcessFileMailButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newProcessFileMailButton.Click
        Try
420:            Dim mailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing

422:            If (Not objOLApplication.ActiveInspector() Is Nothing) Then

423:                If (TypeOf objOLApplication.ActiveInspector().CurrentItem() Is Microsoft.Office.Interop.Outlook.MailItem) Then
424:                    mailItem = objOLApplication.ActiveInspector().CurrentItem()
                End If
            End If

            If Not newProcessFile(mailItem) Then CancelDefault = True
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub

    Private Sub addProcessFileMailButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles addProcessFileMailButton.Click
        Try
420:            Dim mailItem As Microsoft.Office.Interop.Outlook.MailItem = Nothing

422:            If (Not objOLApplication.ActiveInspector() Is Nothing) Then

423:                If (TypeOf objOLApplication.ActiveInspector().CurrentItem() Is Microsoft.Office.Interop.Outlook.MailItem) Then
424:                    mailItem = objOLApplication.ActiveInspector().CurrentItem()
                End If
            End If

            If Not addNewDocumentToProcess(mailItem) Then CancelDefault = True
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each explorer button by its Tag and adds a button only when none exists, so
    ''' repeated calls reuse existing controls. If configuring a new control throws, the half-made
    ''' control is deleted by its index and the next button is still attempted.
    ''' </summary>
    Friend Sub addButtons(ByVal standardBar As Microsoft.Office.Core.CommandBar) Implements Connect_Interface.addButtons
        Try
            ' The third FindControl argument is the Tag, which matches the Tag assigned when the
            ' button is created below.
            newDocumentButton = standardBar.FindControl(, , "DoRISNewDocument")
            If newDocumentButton Is Nothing Then
                Dim cntrl As Microsoft.Office.Core.CommandBarControl = Nothing
                Try
672:                    cntrl = standardBar.Controls.Add(MsoControlType.msoControlButton)
673:                    newDocumentButton = cntrl
                    ' Lets pending window messages run before the new control is configured.
                    System.Windows.Forms.Application.DoEvents()
674:                    newDocumentButton.Caption = newDocumentCaption
675:                    newDocumentButton.TooltipText = newDocumentToolTip
685:                    newDocumentButton.Tag = "DoRISNewDocument"
676:                    newDocumentButton.Enabled = True
677:                    newDocumentButton.Visible = DoRISSettings.hasDoc
678:                    newDocumentButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                    newDocumentButton.FaceId = faceIdNewDoc

                Catch ex As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
                    If Not cntrl Is Nothing Then standardBar.Controls(cntrl.Index).Delete()
                End Try
            End If

            newProcessFileButton = standardBar.FindControl(, , "DorisNewProcess")
            If newProcessFileButton Is Nothing Then
                Dim cntrl As Microsoft.Office.Core.CommandBarControl = Nothing
                Try
692:                    cntrl = standardBar.Controls.Add(MsoControlType.msoControlButton)
693:                    newProcessFileButton = cntrl

694:                    newProcessFileButton.Caption = newProcessCaption
695:                    newProcessFileButton.TooltipText = newProcessToolTip
696:                    newProcessFileButton.Enabled = True
697:                    newProcessFileButton.Visible = DoRISSettings.hasWF
698:                    newProcessFileButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption

                    newProcessFileButton.FaceId = faceIdNewProc

703:                    newProcessFileButton.Tag = "DorisNewProcess"

                Catch ex As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
                    If Not cntrl Is Nothing Then standardBar.Controls(cntrl.Index).Delete()
                End Try
            End If

            addProcessFileButton = standardBar.FindControl(, , "DorisAddProcess")
            If addProcessFileButton Is Nothing Then
                Dim cntrl As Microsoft.Office.Core.CommandBarControl = Nothing

                Try
709:                    cntrl = standardBar.Controls.Add(MsoControlType.msoControlButton)
710:                    addProcessFileButton = cntrl

714:                    addProcessFileButton.Caption = addProcessCaption
715:                    addProcessFileButton.TooltipText = addProcessToolTip
716:                    addProcessFileButton.Enabled = True
717:                    addProcessFileButton.Visible = DoRISSettings.hasWF
718:                    addProcessFileButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                    addProcessFileButton.FaceId = faceIdAddProc
723:                    addProcessFileButton.Tag = "DorisAddProcess"

                Catch ex As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
                    If Not cntrl Is Nothing Then standardBar.Controls(cntrl.Index).Delete()
                End Try
            End If

        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)

        End Try


    End Sub

    ''' <summary>
    ''' Must run before the other members: it creates the web service client, hooks the events, and
    ''' sets the captions, tooltips and header that addButtons, NewInspector and the message boxes
    ''' read. The application argument is untyped and is read late-bound.
    ''' </summary>
    Friend Sub init(ByVal application) Implements Connect_Interface.init
        webserviceOutlook = New Webservice_Outlook
        objOLApplication = application
        objOLActiveExplorer = application.ActiveExplorer
        objOLInspectors = application.Inspectors

        ' header is the title of every message box in this class.
        header = "DoRIS Outlook Add-In " & getVersion()

        ' The inspector code finds existing buttons by these exact captions, so changing one
        ' leaves older buttons unmatched and a new button is added beside them.
        newDocumentCaption = "Neues DoRIS Schriftstück"
        newDocumentToolTip = "Ausgewählte E-Mail zu DoRIS hinzufügen"
        newProcessCaption = "Neuer DoRIS Vorgang"
        newProcessToolTip = "Ausgewählte E-Mail als neues DoRIS Schriftstück zu neuem DoRIS Vorgang hinzufügen"
        addProcessToolTip = "Ausgewählte E-Mail als neues DoRIS Schriftstück einem DoRIS Vorgang hinzufügen"
        addProcessCaption = "Neues DoRIS Schriftstück in Vorgang"
    End Sub

    ''' <summary>
    ''' Explorer buttons are deleted through standardBar by their index, and inspector buttons are
    ''' deleted directly. On Error Resume Next lets the teardown continue past any control that no
    ''' longer exists. No button is deleted when standardBar is Nothing, but the service and the
    ''' Outlook references are released in either case.
    ''' </summary>
    Friend Sub closeMe(ByVal standardBar As Microsoft.Office.Core.CommandBar) Implements Connect_Interface.closeMe
        On Error Resume Next
        If Not standardBar Is Nothing Then
            If Not newDocumentButton Is Nothing Then
                standardBar.Controls(newDocumentButton.Index).Delete()
                newDocumentButton = Nothing
            End If
            If Not newDocumentMailButton Is Nothing Then
                newDocumentMailButton.Delete()
                newDocumentMailButton = Nothing
            End If

            If Not newProcessFileButton Is Nothing Then
                standardBar.Controls(newProcessFileButton.Index).Delete()
                newProcessFileButton = Nothing
            End If
            If Not newProcessFileMailButton Is Nothing Then
                newProcessFileMailButton.Delete()
                newProcessFileMailButton = Nothing
            End If
            If Not addProcessFileButton Is Nothing Then
                standardBar.Controls(addProcessFileButton.Index).Delete()
                addProcessFileButton = Nothing
            End If
            If Not addProcessFileMailButton Is Nothing Then
                addProcessFileMailButton.Delete()
                addProcessFileMailButton = Nothing
            End If

        End If

        If Not webserviceOutlook Is Nothing Then
            webserviceOutlook.closeMe()
            webserviceOutlook = Nothing
        End If
        ' Setting the WithEvents fields to Nothing also detaches their event handlers.
        SelectedMailItem = Nothing
        objOLInspectors = Nothing
        objOLActiveExplorer = Nothing
        objOLApplication = Nothing
    End Sub

    ''' <summary>
    ''' Reapplies hasDoc and hasWF to the explorer buttons. It assumes addButtons has created all
    ''' three, since a Nothing button throws here.
    ''' </summary>
    Friend Sub handleVisibility() Implements Connect_Interface.handleVisibility
        newDocumentButton.Visible = DoRISSettings.hasDoc
        newProcessFileButton.Visible = DoRISSettings.hasWF
        addProcessFileButton.Visible = DoRISSettings.hasWF
    End Sub

End Class
