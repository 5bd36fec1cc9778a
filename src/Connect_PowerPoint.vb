' Puts three add-in buttons on a PowerPoint command bar and turns each click into a fixed
' sequence: load the settings, check the needed document types with plausi, then pass the active
' presentation to the web service wrapper. A click is cancelled when any step fails, and a failure
' in the web service step also opens the properties form. init must run first, because it creates
' the service, stores the application and sets the captions that addButtons reads.
' handleVisibility can later reapply button visibility from the settings. closeMe deletes the
' buttons and releases the service and the application.
Imports Core = Microsoft.Office.Core
Imports PPT = Microsoft.Office.Interop.PowerPoint
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Friend Class Connect_PowerPoint
    Implements Connect_Interface

    ''' <summary>
    ''' Set in init and cleared in closeMe; every click handler reads ActivePresentation from it.
    ''' </summary>
    Private WithEvents objPowerPointApplication As PPT.Application

    ''' <summary>
    ''' WithEvents lets the Handles clauses below follow whichever button object the field holds, so
    ''' the assignments in addButtons wire up Click, and setting the field to Nothing detaches it.
    ''' </summary>
    Private WithEvents newDocumentButton As Core.CommandBarButton
    Private WithEvents newProcessFileButton As Core.CommandBarButton
    Private WithEvents addProcessFileButton As Core.CommandBarButton

    ''' <summary>
    ''' Created in init and closed in closeMe; all three actions send the active presentation
    ''' through this object.
    ''' </summary>
    Private webservicePowerPoint As Webservice_PowerPoint

    ''' <summary>
    ''' Each check gates the next: the settings must load, the DD document type must pass plausi,
    ''' and only then is the document created. True lets the click go ahead, and False cancels it.
    ''' </summary>
    Private Function newDocument() As Boolean
        Try
440:        If Not DoRISSettings.loadSettings(True, True) Then
                Return False
            End If

            '---------------- NEW PRES -----------------------------
441:        If Not plausi(DoRISSettings.DocumentTypeDD) Then
                Return False
            End If

            '---------------- NEW PRES -----------------------------
442:        If Not webservicePowerPoint.newDocument(objPowerPointApplication.ActivePresentation) Then
                ' When the service fails, the properties form is shown so the settings can be
                ' corrected, and False then cancels the click.
                connectMain.showFrmProp()
                Return False
            End If

            Return True
        Catch excep As Exception
            ' This Catch has no Return, so the function ends with its default value False and the
            ' click is cancelled here as well.
            MsgBox("Fehler in Zeile " & Erl() & ": " & excep.Message, MsgBoxStyle.Information, header)
        End Try
    End Function

    Private Sub newDocumentButton_Click(ByVal Ctrl As Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newDocumentButton.Click
        ' CancelDefault is ByRef; setting it to True tells Office to skip the button's default
        ' action.
        If Not newDocument() Then CancelDefault = True
    End Sub

    '---------------- NEW PROCESS -----------------------------
    Private Function newProcessFile() As Boolean
        Try
25:         If Not DoRISSettings.loadSettings(True, True) Then
                Return False
            End If

            '---------------- NEW PROC -----------------------------
26:         If Not plausi(DoRISSettings.DocumentTypeDD) Or Not plausi(DoRISSettings.DocumentTypeDV) Then
                ' Or evaluates both plausi calls, so both types are always checked, and either one
                ' failing stops the action. For example, DD passing and DV failing still returns
                ' False.
                Return False
            End If

            '---------------- NEUER VORGANG MIT ANGELEGTEM DOKUMENT -----------------------------
742:        If Not webservicePowerPoint.createNewProcessWithDocument(objPowerPointApplication.ActivePresentation) Then
                connectMain.showFrmProp()
                Return False
            End If

            Return True
        Catch Excep As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & Excep.Message, MsgBoxStyle.Information, header)
            Return False
        End Try
    End Function

    Private Sub newProcessFileButton_Click(ByVal Ctrl As Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newProcessFileButton.Click
        If Not newProcessFile() Then CancelDefault = True
    End Sub

    '---------------- NEW DOCUMENT IN PROCESS -----------------------------
    Private Function addNewDocumentToProcess() As Boolean
        Try
            Dim processes As Hashtable
            ' The inner Try gives errors from loading settings and from plausi their own message
            ' and False, apart from the selection and upload that follow.
            Try
880:            If Not DoRISSettings.loadSettings(True, True) Then
                    Return False
                End If

882:            If Not plausi(DoRISSettings.DocumentTypeDD) Then
                    Return False
                End If
            Catch excep As Exception
                MsgBox("Fehler in Zeile " & Erl() & ": " & excep.Message, MsgBoxStyle.Information, header)
                Return False
            End Try

            '---------------- ADD DOC TO EXISTING PROCESS -----------------------------
            processes = connectMain.selectProcess()
            ' If no case is selected, nothing is uploaded and the function still returns True. A
            ' failed upload opens the settings and cancels the click, as on the other paths.
            If Not processes Is Nothing Then
442:            If Not webservicePowerPoint.newDocumentToProcessFile(objPowerPointApplication.ActivePresentation, processes) Then
                    connectMain.showFrmProp()
                    Return False
                End If
            End If

            Return True
        Catch Excep As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & Excep.Message, MsgBoxStyle.Information, header)
            Return False
        End Try
    End Function

    Private Sub addProcessFileButton_Click(ByVal Ctrl As Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles addProcessFileButton.Click
        If Not addNewDocumentToProcess() Then CancelDefault = True
    End Sub

    ''' <summary>
    ''' Each button is first looked up by its Tag and created only if it is not found, so calling
    ''' this again does not add duplicates. If a creation fails, the partly built control is deleted
    ''' and its field is left Nothing.
    ''' </summary>
    Friend Sub addButtons(ByVal standardBar As Core.CommandBar) Implements Connect_Interface.addButtons
        Dim ctlTmp As Core.CommandBarControl
        Try
650:        newDocumentButton = standardBar.FindControl(, , "DoRISNewDocument")
            'wenn vorhanden nicht der neue anzeigen
            If newDocumentButton Is Nothing Then
                ctlTmp = Nothing
                Try
673:                newDocumentButton = standardBar.Controls.Add(Core.MsoControlType.msoControlButton)
                    ctlTmp = newDocumentButton
                    ' DoEvents between property assignments lets PowerPoint process pending
                    ' messages before the next property is set. Only the document button is built
                    ' this way.
                    Application.DoEvents()
674:                newDocumentButton.Caption = newDocumentCaption
                    Application.DoEvents()
675:                newDocumentButton.TooltipText = newDocumentToolTip
                    Application.DoEvents()
685:                newDocumentButton.Tag = "DoRISNewDocument"
                    Application.DoEvents()
676:                newDocumentButton.Enabled = True
                    Application.DoEvents()
677:                newDocumentButton.Visible = DoRISSettings.hasDoc
                    Application.DoEvents()
678:                newDocumentButton.Style = Core.MsoButtonStyle.msoButtonIconAndCaption
                    Application.DoEvents()
                    newDocumentButton.FaceId = faceIdNewDoc
                Catch excep As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & excep.Message & vbNewLine, MsgBoxStyle.Information, header)
                    If Not ctlTmp Is Nothing Then
                        ' ctlTmp holds the control returned by Add before any property succeeded,
                        ' so deleting it by Index removes the half-built button, and a later
                        ' FindControl will not find it.
                        standardBar.Controls(ctlTmp.Index).Delete()
                        newDocumentButton = Nothing
                    End If
                End Try
            End If

            ' The Tag passed here must match the Tag assigned below, or each call adds another
            ' button.
            newProcessFileButton = standardBar.FindControl(, , "DorisNewProcess")
            'wenn vorhanden nicht der neue anzeigen
            If newProcessFileButton Is Nothing Then
                ctlTmp = Nothing
                Try
693:                newProcessFileButton = standardBar.Controls.Add(Core.MsoControlType.msoControlButton)
                    ctlTmp = newProcessFileButton
694:                newProcessFileButton.Caption = newProcessCaption
695:                newProcessFileButton.TooltipText = newProcessToolTip
696:                newProcessFileButton.Enabled = True
697:                newProcessFileButton.Visible = DoRISSettings.hasWF
698:                newProcessFileButton.Style = Core.MsoButtonStyle.msoButtonIconAndCaption
                    ' The Tag is assigned last for this button, so an error in an earlier property
                    ' leaves the new control without a Tag until the control is deleted in the
                    ' handler.
                    newProcessFileButton.FaceId = faceIdNewProc
703:                newProcessFileButton.Tag = "DorisNewProcess"
                Catch excep As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & excep.Message & vbNewLine, MsgBoxStyle.Information, header)
                    If Not ctlTmp Is Nothing Then
                        standardBar.Controls(ctlTmp.Index).Delete()
                        newProcessFileButton = Nothing
                    End If
                End Try
            End If

            addProcessFileButton = standardBar.FindControl(, , "DorisAddProcess")
            'wenn vorhanden nicht der neue anzeigen
            If addProcessFileButton Is Nothing Then
                ctlTmp = Nothing
                Try
710:                addProcessFileButton = standardBar.Controls.Add(Core.MsoControlType.msoControlButton)
                    ctlTmp = addProcessFileButton
714:                addProcessFileButton.Caption = addProcessCaption
715:                addProcessFileButton.TooltipText = addProcessToolTip
716:                addProcessFileButton.Enabled = True
717:                addProcessFileButton.Visible = DoRISSettings.hasWF
718:                addProcessFileButton.Style = Core.MsoButtonStyle.msoButtonIconAndCaption
                    addProcessFileButton.FaceId = faceIdAddProc
723:                addProcessFileButton.Tag = "DorisAddProcess"
                Catch excep As Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & excep.Message & vbNewLine, MsgBoxStyle.Information, header)
                    If Not ctlTmp Is Nothing Then
                        standardBar.Controls(ctlTmp.Index).Delete()
                        addProcessFileButton = Nothing
                    End If
                End Try
            End If
        Catch Excep As Exception
            ' The outer Catch covers errors in FindControl itself. A failure there skips every
            ' button handled after it in this method.
            MsgBox("Fehler in Zeile " & Erl() & ": " & Excep.Message & vbNewLine, MsgBoxStyle.Information, header)
        End Try

        ' The Tags are set again after every path, since later FindControl lookups rely on them.
        ' A field that a failed creation left Nothing is skipped.
        If Not newDocumentButton Is Nothing Then newDocumentButton.Tag = "DoRISNewDocument"
        If Not newProcessFileButton Is Nothing Then newProcessFileButton.Tag = "DorisNewProcess"
        If Not addProcessFileButton Is Nothing Then addProcessFileButton.Tag = "DorisAddProcess"
    End Sub

    Friend Sub init(ByVal application As Object) Implements Connect_Interface.init
        ' Must run before addButtons and before any click, because the captions set here are read
        ' by addButtons, and every click uses the service and the application.
        webservicePowerPoint = New Webservice_PowerPoint()

        objPowerPointApplication = application
        ' header is the title of every message box in this class.
        header = "DoRIS MS PowerPoint Add-In " & getVersion()
        newDocumentCaption = "Neues DoRIS Schriftstück"
        newDocumentToolTip = "Neues DoRIS Schriftstück"
        newProcessCaption = "Neuer DoRIS Vorgang"
        newProcessToolTip = "Neuer DoRIS Vorgang mit neuem DoRIS Schriftstück"

        addProcessToolTip = "Neues DoRIS Schriftstück in vorhandenem DoRIS Vorgang"
        addProcessCaption = "Neues DoRIS Schriftstück in DoRIS Vorgang"
    End Sub

    ''' <summary>
    ''' Removes the control at the button's position on the bar, then pumps messages so the bar
    ''' updates before further work.
    ''' </summary>
    Private Sub killButton(ByVal standardBar As Core.CommandBar, ByVal button As Core.CommandBarButton)
        If Not button Is Nothing Then
            standardBar.Controls(button.Index).Delete()
            Application.DoEvents()
            button = Nothing
        End If
    End Sub

    Friend Sub closeMe(ByVal standardBar As Core.CommandBar) Implements Connect_Interface.closeMe
        ' On Error Resume Next lets cleanup go on past a failing Delete, so the service is still
        ' closed and the application reference is still dropped.
        On Error Resume Next
        ' Buttons are deleted only when a bar is passed in. The service and the application are
        ' released either way.
        If Not standardBar Is Nothing Then
            If Not newDocumentButton Is Nothing Then
                newDocumentButton.Delete()
                newDocumentButton = Nothing
            End If
            If Not newProcessFileButton Is Nothing Then
                newProcessFileButton.Delete()
                newProcessFileButton = Nothing
            End If
            If Not addProcessFileButton Is Nothing Then
                addProcessFileButton.Delete()
                addProcessFileButton = Nothing
            End If
        End If

        If Not webservicePowerPoint Is Nothing Then
            webservicePowerPoint.closeMe()
            webservicePowerPoint = Nothing
        End If

        objPowerPointApplication = Nothing
    End Sub

    ''' <summary>
    ''' Reads hasDoc and hasWF again, so button visibility follows changed settings. It expects all
    ''' three fields to be set, which holds only when addButtons found or created each button.
    ''' </summary>
    Friend Sub handleVisibility() Implements Connect_Interface.handleVisibility
        newDocumentButton.Visible = DoRISSettings.hasDoc
        newProcessFileButton.Visible = DoRISSettings.hasWF
        addProcessFileButton.Visible = DoRISSettings.hasWF
    End Sub

    ''' <summary>
    ''' PowerPoint does no selection handling here; the interface member has an empty body.
    ''' </summary>
    Friend Sub HandleSelectionChange(ByVal ActiveExplorer As Object) Implements Connect_Interface.HandleSelectionChange
    End Sub
End Class
