Imports Microsoft.Office.Core

Partial Class Connect_Outlook

    ''' <summary>
    ''' Adds the three DoRIS entries to a context menu. Their clicks run the toolbar buttons'
    ''' handlers, which act on SelectedMailItem.
    ''' </summary>
    Private Sub addContextMenu(ByVal CommandBar As Microsoft.Office.Core.CommandBar)
        ' Each button is added and wired before the next one is made, so if one of these steps
        ' throws, the buttons already added stay on the bar with their handlers. The later buttons
        ' are never created, and the message below is all the user sees.
        Try
            ' The document entry shows only when DoRISSettings.hasDoc is set, and both case-file
            ' entries only when hasWF is set.
            newDocumentContextButton = addContextButton(CommandBar, newDocumentCaption, newDocumentToolTip, faceIdNewDoc, DoRISSettings.hasDoc)
            AddHandler newDocumentContextButton.Click, AddressOf newDocumentButton_Click
            newProcessFileContextButton = addContextButton(CommandBar, newProcessCaption, newProcessToolTip, faceIdNewProc, DoRISSettings.hasWF)
            AddHandler newProcessFileContextButton.Click, AddressOf newProcessFileButton_Click
            addProcessFileContextButton = addContextButton(CommandBar, addProcessCaption, addProcessToolTip, faceIdAddProc, DoRISSettings.hasWF)
            AddHandler addProcessFileContextButton.Click, AddressOf addProcessFileButton_Click
        Catch ex As Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbNewLine, MsgBoxStyle.Information, header)
        End Try
    End Sub

    ''' <summary>
    ''' The control from Controls.Add is used as a button because msoControlButton is asked for. It
    ''' is added to the bar first and set up afterwards.
    ''' </summary>
    Private Function addContextButton(ByVal CommandBar As Microsoft.Office.Core.CommandBar, ByVal caption As String, ByVal toolTip As String, ByVal faceId As Integer, ByVal visible As Boolean) As Microsoft.Office.Core.CommandBarButton
        Dim button As Microsoft.Office.Core.CommandBarButton = CommandBar.Controls.Add(MsoControlType.msoControlButton)
        button.Caption = caption
        button.TooltipText = toolTip
        button.FaceId = faceId
        ' With this style the button shows the FaceId icon beside its caption.
        button.Style = MsoButtonStyle.msoButtonIconAndCaption
        ' A hidden button stays on the bar and keeps its Click handler; it is only not shown.
        button.Visible = visible
        Return button
    End Function

End Class
