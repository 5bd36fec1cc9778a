' Adds three command-bar buttons to an Excel toolbar and runs one action per button. Each action
' loads the settings, checks the document types with plausi, and then passes the active workbook
' to Webservice_Excel, which creates a new document, a new process with a document, or a document
' inside a process the user selects. init must run first: it creates the webservice object, stores
' the Excel application, and sets the header and captions that addButtons and every message use.
' When an action fails, its click handler sets CancelDefault, and closeMe removes the buttons and
' releases the webservice and the application reference.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports office = Microsoft.Office.Core


Friend Class Connect_Excel
    Implements Connect_Interface

    ''' <summary>
    ''' Set by init; each action sends this application's ActiveWorkbook to the webservice.
    ''' </summary>
    Dim WithEvents objExcelApplication As Excel.Application

    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind Click, so a button that addButtons finds on
    ''' the bar rather than creates still gets handled once it is assigned here.
    ''' </summary>
    Dim WithEvents newDocumentButton As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents newProcessFileButton As Microsoft.Office.Core.CommandBarButton
    Dim WithEvents addProcessFileButton As Microsoft.Office.Core.CommandBarButton

    Private webserviceExcel As Webservice_Excel

    ''' <summary>
    ''' Returns True only when the settings load, the DD type passes plausi, and the webservice
    ''' creates the document.
    ''' </summary>
    Private Function newDocument() As Boolean
        Try

440:        If Not DoRISSettings.loadSettings(True, True) Then Return False

441:        If Not plausi(DoRISSettings.DocumentTypeDD) Then Return False


442:        If Not webserviceExcel.newDocument(objExcelApplication.ActiveWorkbook) Then
                ' The properties form is opened so the user can correct whatever the webservice
                ' rejected.
                connectMain.showFrmProp()
                Return False
            End If
            Return True


        Catch e As Exception
            ' Erl() reports the label of the last numbered statement reached, which shows which
            ' step failed; the function then ends without a Return and yields False, the Boolean
            ' default, so the click handler cancels.
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)
        End Try
    End Function

    Private Sub newDocumentButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newDocumentButton.Click
        '-- Abbruchvariable für Ribbenbuttons -
        '---
        If Not newDocument() Then
            ' Set whenever newDocument returns False, including after a caught exception.
            CancelDefault = True
        End If

    End Sub


    Private Function newProcessFile() As Boolean
        ' Both the DD and DV types must pass plausi; because Or does not short-circuit, both
        ' checks run even when the first one fails.
        Try

25:         If Not DoRISSettings.loadSettings(True, True) Then Return False

26:         If Not plausi(DoRISSettings.DocumentTypeDD) Or _
               Not plausi(DoRISSettings.DocumentTypeDV) Then Return False

742:        If Not webserviceExcel.createNewProcessWithDocument(objExcelApplication.ActiveWorkbook) Then

                connectMain.showFrmProp()
                Return False
            End If
            Return True


        Catch e As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)

            ' An explicit False here ensures the button click is cancelled after the error
            ' message.
            Return False
        End Try
    End Function

    Private Sub newProcessFileButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newProcessFileButton.Click
        If Not newProcessFile() Then
            CancelDefault = True
        End If
    End Sub

    Private Function addNewDocumentToProcess() As Boolean
        Try

880:        If Not DoRISSettings.loadSettings(True, True) Then Return False


882:        If Not plausi(DoRISSettings.DocumentTypeDD) Then Return False

            Dim selectedProcessFile As Hashtable

            selectedProcessFile = connectMain.selectProcess
            ' If selectProcess returns Nothing, no document is created, yet the function still
            ' returns True, so the click is not cancelled.
            If Not selectedProcessFile Is Nothing Then

442:            If Not webserviceExcel.newDocumentToProcessFile(objExcelApplication.ActiveWorkbook, selectedProcessFile) Then
                    connectMain.showFrmProp()
                    Return False
                End If
            End If

            Return True


        Catch e As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)

            Return False
        End Try
    End Function

    Private Sub addProcessFileButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles addProcessFileButton.Click
        If Not addNewDocumentToProcess() Then
            CancelDefault = True
        End If
    End Sub


    ''' <summary>
    ''' Each button is first looked up by its Tag, and a new one is created only if none exists, so
    ''' repeated calls do not add duplicates. A failure while creating one button is contained in
    ''' its own Try, so the other buttons are still attempted.
    ''' </summary>
    Friend Sub addButtons(ByVal standardBar As office.CommandBar) Implements Connect_Interface.addButtons
        Try

650:        newDocumentButton = standardBar.FindControl(, , "DoRISNewDocument")
            If newDocumentButton Is Nothing Then

                ' Holds the control as soon as Controls.Add returns, so the Catch can remove a
                ' half-configured button.
                Dim ctlTmp As CommandBarControl

                ctlTmp = Nothing
                Try
673:                newDocumentButton = standardBar.Controls.Add(MsoControlType.msoControlButton)
                    ctlTmp = newDocumentButton
                    ' Lets pending Windows messages be processed between each COM property
                    ' assignment on the new button.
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
678:                newDocumentButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                    Application.DoEvents()
                    newDocumentButton.FaceId = faceIdNewDoc

                Catch e As Exception

                    MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message & vbCrLf, MsgBoxStyle.Information, header)

                    If ctlTmp IsNot Nothing Then
                        ' The partly built control is deleted by its Index on the bar, and the
                        ' field is cleared so later code sees no button.
                        standardBar.Controls(ctlTmp.Index).Delete()
                        newDocumentButton = Nothing
                    End If
                End Try
            End If

            newProcessFileButton = standardBar.FindControl(, , "DorisNewProcess")
            If newProcessFileButton Is Nothing Then

                Dim ctlTmp As CommandBarControl

                ctlTmp = Nothing
                Try
693:                newProcessFileButton = standardBar.Controls.Add(MsoControlType.msoControlButton)
                    ctlTmp = newProcessFileButton
694:                newProcessFileButton.Caption = newProcessCaption
695:                newProcessFileButton.TooltipText = newProcessToolTip
696:                newProcessFileButton.Enabled = True
697:                newProcessFileButton.Visible = DoRISSettings.hasWF
698:                newProcessFileButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                    newProcessFileButton.FaceId = faceIdNewProc
703:                newProcessFileButton.Tag = "DorisNewProcess"

                Catch e As Exception

                    MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message & vbCrLf, MsgBoxStyle.Information, header)

                    If Not ctlTmp Is Nothing Then
                        standardBar.Controls(ctlTmp.Index).Delete()
                        newProcessFileButton = Nothing
                    End If
                End Try
            End If

            addProcessFileButton = standardBar.FindControl(, , "DorisAddProcess")
            If addProcessFileButton Is Nothing Then

                Dim ctlTmp As CommandBarControl

                ctlTmp = Nothing
                Try
710:                addProcessFileButton = standardBar.Controls.Add(MsoControlType.msoControlButton)
                    ctlTmp = addProcessFileButton
714:                addProcessFileButton.Caption = addProcessCaption
715:                addProcessFileButton.TooltipText = addProcessToolTip
716:                addProcessFileButton.Enabled = True
717:                addProcessFileButton.Visible = DoRISSettings.hasWF
718:                addProcessFileButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
                    addProcessFileButton.FaceId = faceIdAddProc
723:                addProcessFileButton.Tag = "DorisAddProcess"

                Catch e As Exception

                    MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message & vbCrLf, MsgBoxStyle.Information, header)

                    If Not ctlTmp Is Nothing Then
                        standardBar.Controls(ctlTmp.Index).Delete()
                        addProcessFileButton = Nothing
                    End If

                End Try
            End If
        Catch e As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message & vbCrLf, MsgBoxStyle.Information, header)
        End Try

        ' The tags are written again whether a button was found or created, so the next
        ' FindControl lookup matches them.
        If Not newDocumentButton Is Nothing Then newDocumentButton.Tag = "DoRISNewDocument"
        If Not newProcessFileButton Is Nothing Then newProcessFileButton.Tag = "DorisNewProcess"
        If Not addProcessFileButton Is Nothing Then addProcessFileButton.Tag = "DorisAddProcess"
    End Sub

    ''' <summary>
    ''' Must run before addButtons, because the captions and tooltips set here are read when the
    ''' buttons are created, and header is the title of every message box.
    ''' </summary>
    Friend Sub init(ByVal application As Object) Implements Connect_Interface.init
        Me.webserviceExcel = New Webservice_Excel
        Me.objExcelApplication = application

        header = "DoRIS MS Excel Add-In " & getVersion()

        newDocumentCaption = "Neues DoRIS Schriftstück"
        newDocumentToolTip = "Neues DoRIS Schriftstück"
        newProcessCaption = "Neuer DoRIS Vorgang"
        newProcessToolTip = "Neuer DoRIS Vorgang mit neuem DoRIS Schriftstück"
        addProcessToolTip = "Neues DoRIS Schriftstück in vorhandenem DoRIS Vorgang"
        addProcessCaption = "Neues DoRIS Schriftstück in DoRIS Vorgang"

    End Sub

    ''' <summary>
    ''' Deletes the control at the button's Index on the bar; because button is passed ByVal, the
    ''' final assignment clears only the parameter, and the class fields keep their references.
    ''' </summary>
    Private Sub killButton(ByVal standardBar As office.CommandBar, ByVal button As office.CommandBarButton)

        If Not button Is Nothing Then
            standardBar.Controls(button.Index).Delete()
            Application.DoEvents()
            button = Nothing

        End If
    End Sub

    Friend Sub closeMe(ByVal standardBar As office.CommandBar) Implements Connect_Interface.closeMe
        ' Each teardown step runs even if an earlier one raises, for example when a button is
        ' already gone from the bar.
        On Error Resume Next
        If Not standardBar Is Nothing Then
            killButton(standardBar, newDocumentButton)
            killButton(standardBar, newProcessFileButton)
            killButton(standardBar, addProcessFileButton)
        End If
        ' The webservice's own closeMe runs before the reference is dropped.
        If Not webserviceExcel Is Nothing Then
            webserviceExcel.closeMe()
            webserviceExcel = Nothing
        End If
        objExcelApplication = Nothing
    End Sub

    ''' <summary>
    ''' Reapplies the settings flags, with hasDoc for the document button and hasWF for both process
    ''' buttons; all three button fields must be set, or the property access fails.
    ''' </summary>
    Friend Sub handleVisibility() Implements Connect_Interface.handleVisibility
        '-- kümmert sich um die im Ribben angezeigten Kommandobuttons -
        '---
        Me.newDocumentButton.Visible = DoRISSettings.hasDoc
        Me.newProcessFileButton.Visible = DoRISSettings.hasWF
        Me.addProcessFileButton.Visible = DoRISSettings.hasWF

    End Sub


    ''' <summary>
    ''' Required by Connect_Interface; the Excel connection takes no action on a selection change.
    ''' </summary>
    Friend Sub HandleSelectionChange(ByVal ActiveExplorer As Object) Implements Connect_Interface.HandleSelectionChange
    End Sub
End Class
