Imports Microsoft.Office.Core

''' <summary>
''' Word implementation of Connect_Interface. init must run first, because it creates webserviceWord
''' and sets the header and caption texts that addButtons and the message boxes read. addButtons
''' then wires three toolbar buttons whose Click events run the workflows below, and closeMe tears
''' everything down.
''' </summary>
Friend Class Connect_Word
	Implements Connect_Interface

	''' <summary>
	''' Set by init and released in closeMe; the workflows pass its ActiveDocument to the web
	''' service.
	''' </summary>
	Private WithEvents objWApplication As Microsoft.Office.Interop.Word.Application
	''' <summary>
	''' Declared WithEvents so the Handles clauses below receive clicks. addButtons fills it, either
	''' with an existing control that has the same Tag or with a newly added one.
	''' </summary>
	Private WithEvents newDocumentButton As Microsoft.Office.Core.CommandBarButton
	Private WithEvents newProcessFileButton As Microsoft.Office.Core.CommandBarButton
	Private WithEvents addProcessFileButton As Microsoft.Office.Core.CommandBarButton
	''' <summary>
	''' Created in init; every workflow method calls it without a Nothing check, so they depend on
	''' init having run.
	''' </summary>
	Dim webserviceWord As Webservice_Word

	''' <summary>
	''' Runs the settings load, then plausi, then the service call, and stops at the first False.
	''' Only a successful service call yields True, and a failed service call also opens the
	''' properties form.
	''' </summary>
	Private Function newDocument() As Boolean
		Try
440:
			' Numeric labels such as 440 are what Erl reports in the error message, so they show
			' which step failed.
			If loadSettings(True, True) = False Then
				newDocument = False
				Exit Function
			End If

441:
			If plausi(DocumentTypeDD) = False Then
				newDocument = False
				Exit Function
			End If

442:
			If webserviceWord.newDocument(objWApplication.ActiveDocument) = False Then
				connectMain.showFrmProp()
				newDocument = False
				Exit Function
			End If
			Return True

		Catch ex As Exception
			' There is no Return here, so after the message the function yields the Boolean
			' default False and the click handler cancels the default action.
			MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
		End Try
	End Function

	Private Sub newDocumentButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newDocumentButton.Click
		' CancelDefault is set only on failure, so Word's own button action proceeds after a
		' successful run.
		If newDocument() = False Then CancelDefault = True
	End Sub

	Private Function newProcessFile() As Boolean
		Try
25:
			If loadSettings(True, True) = False Then
				newProcessFile = False
				Exit Function
			End If

26:
			' Or evaluates both plausi calls even when the first returns False, so both document
			' types are always checked.
			If plausi(DocumentTypeDD) = False Or plausi(DocumentTypeDV) = False Then
				newProcessFile = False
				Exit Function
			End If

742:
			If webserviceWord.createNewProcessWithDocument(objWApplication.ActiveDocument) = False Then
				connectMain.showFrmProp()
				newProcessFile = False
				Exit Function
			End If
			Return True
		Catch ex As Exception
			MsgBox("Fehler in Zeile " & Erl() & ": " + ex.Message, MsgBoxStyle.Information, header)
			Return False
		End Try
	End Function

	Private Sub newProcessFileButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles newProcessFileButton.Click
		If newProcessFile() = False Then CancelDefault = True
	End Sub

	''' <summary>
	''' The inner Try covers only the checks; an error there shows its message and exits with the
	''' default False.
	''' </summary>
	Private Function addNewDocumentToProcess() As Boolean
		Try
			Try
880:
				If loadSettings(True, True) = False Then
					addNewDocumentToProcess = False
					Exit Function
				End If
882:
				If (plausi(DocumentTypeDD) = False) Then
					addNewDocumentToProcess = False
					Exit Function
				End If
			Catch ex As Exception
				MsgBox("Fehler in Zeile " & Erl() & ": " + ex.Message, MsgBoxStyle.Information, header)
				Exit Function
			End Try

			Dim ht As Hashtable

			ht = connectMain.selectProcess
			' If selectProcess returns Nothing, nothing is sent and the method still returns True,
			' so the click is not cancelled.
			If Not ht Is Nothing Then
442:
				If webserviceWord.newDocumentToProcessFile(objWApplication.ActiveDocument, ht) = False Then
					connectMain.showFrmProp()
					addNewDocumentToProcess = False
					Exit Function
				End If
			End If

			Return True
		Catch ex As Exception
			MsgBox("Fehler in Zeile " & Erl() & ": " + ex.Message, MsgBoxStyle.Information, header)
			Return False
		End Try
	End Function

	Private Sub addProcessFileButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles addProcessFileButton.Click
		If addNewDocumentToProcess() = False Then CancelDefault = True
	End Sub

	''' <summary>
	''' Repeats one pattern for three buttons: look up a control by its Tag, create and configure
	''' one if none exists, then set caption, tooltip and icon in both cases. This way the texts set
	''' in init replace whatever an existing control showed.
	''' </summary>
	Friend Sub addButtons(ByVal standardBar As Microsoft.Office.Core.CommandBar) Implements Connect_Interface.addButtons
		Try

			standardBar.Visible = True

650:
			' This lookup has no Try of its own, so an exception here goes to the outer Catch and
			' skips the remaining buttons.
			newDocumentButton = standardBar.FindControl(, , "DoRISNewDocument", , )
			If newDocumentButton Is Nothing Then
				Dim ctlTmp As Microsoft.Office.Core.CommandBarControl = Nothing
				Try
673:
					newDocumentButton = standardBar.Controls.Add(MsoControlType.msoControlButton)
					ctlTmp = newDocumentButton
685:
					newDocumentButton.Tag = "DoRISNewDocument"
676:
					newDocumentButton.Enabled = True
677:
					' Visibility from hasDoc or hasWF is applied here only to newly created
					' buttons; handleVisibility updates it later.
					newDocumentButton.Visible = (hasDoc = True)
678:
					newDocumentButton.Style = MsoButtonStyle.msoButtonIconAndCaption
				Catch ex As System.Exception
					MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
					' A button that was added but failed during configuration is removed again by
					' its collection Index, and the field is cleared so no half-built control
					' stays in use.
					If Not ctlTmp Is Nothing Then
						standardBar.Controls(ctlTmp.Index).Delete()
						newDocumentButton = Nothing
					End If
				End Try
			End If

			If Not newDocumentButton Is Nothing Then
				newDocumentButton.Caption = newDocumentCaption
				newDocumentButton.TooltipText = newDocumentToolTip
				newDocumentButton.FaceId = faceIdNewDoc
			End If

			Try
				newProcessFileButton = standardBar.FindControl(, , "DorisNewProcess", , )
			Catch ex As Exception
				' DoNothing
			End Try
			If newProcessFileButton Is Nothing Then
				Dim ctlTmp As Microsoft.Office.Core.CommandBarControl = Nothing
				Try
693:
					newProcessFileButton = standardBar.Controls.Add(MsoControlType.msoControlButton)
					ctlTmp = newProcessFileButton
696:
					newProcessFileButton.Enabled = True
697:
					newProcessFileButton.Visible = (hasWF = True)
698:
					newProcessFileButton.Style = MsoButtonStyle.msoButtonIconAndCaption
703:
					newProcessFileButton.Tag = "DorisNewProcess"
				Catch ex As System.Exception
					MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
					If Not ctlTmp Is Nothing Then
						standardBar.Controls(ctlTmp.Index).Delete()
						newProcessFileButton = Nothing
					End If
				End Try
			End If

			If Not newProcessFileButton Is Nothing Then
				newProcessFileButton.Caption = newProcessCaption
				newProcessFileButton.TooltipText = newProcessToolTip
				newProcessFileButton.FaceId = faceIdNewProc
			End If

			Try
				addProcessFileButton = standardBar.FindControl(, , "DorisAddProcess", , )
			Catch ex As Exception
				' DoNothing
			End Try
			If addProcessFileButton Is Nothing Then
				Dim ctlTmp As Microsoft.Office.Core.CommandBarControl = Nothing
				Try
710:
					addProcessFileButton = standardBar.Controls.Add(MsoControlType.msoControlButton)
					ctlTmp = addProcessFileButton
716:
					addProcessFileButton.Enabled = True
717:
					addProcessFileButton.Visible = (hasWF = True)
718:
					addProcessFileButton.Style = MsoButtonStyle.msoButtonIconAndCaption
723:
					addProcessFileButton.Tag = "DorisAddProcess"
				Catch ex As System.Exception
					MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
					If Not ctlTmp Is Nothing Then
						standardBar.Controls(ctlTmp.Index).Delete()
						addProcessFileButton = Nothing
					End If
				End Try
			End If
			If Not addProcessFileButton Is Nothing Then
				addProcessFileButton.Caption = addProcessCaption
				addProcessFileButton.TooltipText = addProcessToolTip
				addProcessFileButton.FaceId = faceIdAddProc
			End If

		Catch ex As System.Exception
			MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
		End Try

		' Runs after the outer Try, so tags are reapplied to every button field that is set, even
		' when an error interrupted setup above.
		If Not newDocumentButton Is Nothing Then newDocumentButton.Tag = "DoRISNewDocument"
		If Not newProcessFileButton Is Nothing Then newProcessFileButton.Tag = "DorisNewProcess"
		If Not addProcessFileButton Is Nothing Then addProcessFileButton.Tag = "DorisAddProcess"
	End Sub

	''' <summary>
	''' The application arrives as Object and is assigned to the typed Word field used by all
	''' workflows.
	''' </summary>
	Friend Sub init(ByVal application As Object) Implements Connect_Interface.init
		Me.webserviceWord = New Webservice_Word
		Me.objWApplication = application
		header = "DoRIS MS Word Add-In " & getVersion()
		newDocumentCaption = "Neues DoRIS Schriftstück"
		newDocumentToolTip = "Neues DoRIS Schriftstück"
		newProcessCaption = "Neuer DoRIS Vorgang"
		newProcessToolTip = "Neuer DoRIS Vorgang mit neuem DoRIS Schriftstück"

		addProcessToolTip = "Neues DoRIS Schriftstück in vorhandenem DoRIS Vorgang"
		addProcessCaption = "Neues DoRIS Schriftstück in DoRIS Vorgang"
	End Sub

	Private Sub killButton(ByVal standardBar As Microsoft.Office.Core.CommandBar, ByVal button As Microsoft.Office.Core.CommandBarButton)
		If Not (button Is Nothing) Then
			' Deletes through the bar's Controls collection using the button's Index.
			standardBar.Controls(button.Index).Delete()
			System.Windows.Forms.Application.DoEvents()
			button = Nothing
		End If
	End Sub

	Friend Sub closeMe(ByVal standardBar As Microsoft.Office.Core.CommandBar) Implements Connect_Interface.closeMe
		' Resume Next lets each teardown step run even if an earlier deletion or the service close
		' throws.
		On Error Resume Next
		If Not (standardBar Is Nothing) Then
			killButton(standardBar, newDocumentButton)
			killButton(standardBar, newProcessFileButton)
			killButton(standardBar, addProcessFileButton)
		End If

		If Not (webserviceWord Is Nothing) Then
			Me.webserviceWord.closeMe()
			webserviceWord = Nothing
		End If

		objWApplication = Nothing
	End Sub

	Friend Sub handleVisibility() Implements Connect_Interface.handleVisibility
		' Resume Next skips any button left Nothing by a failed creation without stopping the
		' updates to the others.
		On Error Resume Next
		' Is invoked by Setup-Form !
		newDocumentButton.Visible = (hasDoc = True)
		newProcessFileButton.Visible = (hasWF = True)
		addProcessFileButton.Visible = (hasWF = True)
	End Sub

	Friend Sub HandleSelectionChange(ByVal ActiveExplorer As Object) Implements Connect_Interface.HandleSelectionChange
		' Function only needed for MS Outlook Add-In
	End Sub

End Class
