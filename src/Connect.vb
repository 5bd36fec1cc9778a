' Loads into an Office host (Outlook, Word, Excel or PowerPoint) as a COM add-in, picks a
' host-specific connectObj by the host's name and adds DoRIS buttons to the host's "Standard"
' command bar. The host calls OnConnection first, which sets objOLCommandBars and connectObj and
' runs signIn. OnStartupComplete then finds or creates the home and settings buttons, lets
' connectObj add its own controls between them, and applies the registry-driven visibility flags.
' Clicks open the web client in the shared browser control or the properties dialog.
' OnBeginShutdown removes the buttons and clears the shared references in mainModul.
Imports System.Runtime.InteropServices
Imports Extensibility
Imports System.Resources
Imports System.Reflection
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.PowerPoint

''' <summary>
''' The Guid and ProgId give the COM identity under which the host creates this class; the host then
''' drives it only through the IDTExtensibility2 methods below.
''' </summary>
<Guid("9A5079A7-0679-4D64-9201-1FEAF97C2B9E"), ProgId("DoRISOutlookAddIn.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' Created with the instance and used only as a fallback source for the home button picture;
    ''' OnConnection recreates it only if OnBeginShutdown has set it to Nothing.
    ''' </summary>
    Private optionPage As New optionPage

    ''' <summary>
    ''' Because the fields are WithEvents, the Click handlers follow whatever button is assigned to
    ''' them, whether reused through FindControl or newly added.
    ''' </summary>
    Private WithEvents DoRISHomeButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents DoRISSettingsButton As Microsoft.Office.Core.CommandBarButton


    ''' <summary>
    ''' Cache for the home button image; getPicture fills it once and returns the same object
    ''' afterwards.
    ''' </summary>
    Private picture As System.Drawing.Image
    ''' <summary>
    ''' Replaced by a fresh dialog on every showFrmProp call.
    ''' </summary>
    Private frmProp As New frmProperties

    ''' <summary>
    ''' Created in OnConnection, but selectProcess builds its own dialog and leaves this field at
    ''' Nothing afterwards.
    ''' </summary>
    Private frmFind As frmFind

    ''' <summary>
    ''' The host bar named "Standard"; when none is found no buttons are created.
    ''' </summary>
    Private standardBar As CommandBar = Nothing

    ''' <summary>
    ''' Must exist before showLoginScreen runs; OnConnection creates it just before signIn.
    ''' </summary>
    Private frmLogin As frmLogin = Nothing

    ''' <summary>
    ''' Set per host in OnConnection; OnStartupComplete adds nothing while this is Nothing, and its
    ''' OnUpdate event is forwarded to connectObj.
    ''' </summary>
    Private WithEvents objOLCommandBars As CommandBars
    ''' <summary>
    ''' Stays Nothing when the host name matches none of the four names in OnConnection, in which
    ''' case the call to connectObj.init there raises an error that its handler reports.
    ''' </summary>
    Private connectObj As Connect_Interface

    ''' <summary>
    ''' Sets the caption and tooltip that OnStartupComplete reads when it creates the settings
    ''' button, so it must run first, as it does from OnConnection.
    ''' </summary>
    Private Sub init()

        mainModul.SettingsCaption = "DoRIS Add-In Settings"
        mainModul.settingsToolTip = "DoRIS Add-In Settings"

    End Sub

    '  Client-Anwendung wird heruntergefahren
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown

        ' Every cleanup step below is attempted even if an earlier one raises, for example when
        ' the host has already removed the bar.
        On Error Resume Next

        signOut()

        ' connectObj is closed while standardBar is still set, so it gets a valid bar for its own
        ' cleanup.
        If (Not (connectObj Is Nothing)) Then
            connectObj.closeMe(standardBar)
            connectObj = Nothing
        End If

        'Buttons löschen:
        If (Not (standardBar Is Nothing)) Then
            ' Each button is deleted through the bar's Controls by its own Index, and DoEvents
            ' lets the host process the deletion before the next step.
            If (Not (DoRISHomeButton Is Nothing)) Then
                standardBar.Controls(DoRISHomeButton.Index).Delete()
                System.Windows.Forms.Application.DoEvents()
                DoRISHomeButton = Nothing
            End If
            If (Not (DoRISSettingsButton Is Nothing)) Then
                standardBar.Controls(DoRISSettingsButton.Index).Delete()
                System.Windows.Forms.Application.DoEvents()
                DoRISSettingsButton = Nothing
            End If

        End If

        ' Dropping these fields and the shared mainModul references means this instance no longer
        ' holds the host's command bar objects or the forms.
        standardBar = Nothing
        objOLCommandBars = Nothing

        picture = Nothing
        frmProp = Nothing
        frmFind = Nothing
        optionPage = Nothing

        mainModul.connectMain = Nothing
        mainModul.webBrowserMain = Nothing

        frmLogin = Nothing
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub


    'Handles the PRIBEVO OutlookAddIn's load event
    '*********************************************************************'
    ':Purpose:      Is fired when the Host-Application is loaded.
    '*********************************************************************'
    ':Inputs:       custom()    :   Not applicable.
    '*********************************************************************'
    ':Outputs:      The Host-application (MS Outlook) is loaded.
    '*********************************************************************'
    ':Revision:     Revision#1
    '*********************************************************************'
    Public Sub OnStartupComplete(ByRef custom As System.Array) _
      Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' Used only by the name search that runs when looking the bar up by name fails.
        Dim lngIndex, i As Integer

        Try

            ' Publishes this instance through mainModul so other code can reach it.
            connectMain = Me

            ' The browser control is taken once from a frmHelpAbout instance and kept in
            ' mainModul; the home button later passes it to WebService.showDoRISHome.
            If webBrowserMain Is Nothing Then
                Dim frm As frmHelpAbout = New frmHelpAbout()
                webBrowserMain = frm.getWebBrowserControl()
            End If

121:            If (objOLCommandBars Is Nothing) Then Exit Sub

            ' Looking up a missing bar by name raises an error, which is swallowed so the name
            ' search below can run.
            Try
                standardBar = objOLCommandBars("Standard")
            Catch e As System.Exception

            End Try


            ' COM collections are 1-based, so the loop runs from 1 to Count and takes the first
            ' bar whose Name is exactly "Standard".
            If (standardBar Is Nothing) Then '..for Word 2000 compatibility
122:                lngIndex = objOLCommandBars.Count
                For i = 1 To lngIndex
123:                    If ("Standard" = objOLCommandBars.Item(i).Name) Then
124:                        standardBar = objOLCommandBars.Item(i)
                        Exit For
                    End If
125:                Next
            End If

126:            If (Not (standardBar Is Nothing)) Then

                ' Looking the button up by its Tag reuses a button left on the bar earlier instead
                ' of adding a second one.
                DoRISHomeButton = standardBar.FindControl(Tag:="DoRISHome")

                If (DoRISHomeButton Is Nothing) Then

672:                    Dim newDoRISHomeCBB As Microsoft.Office.Core.CommandBarControl = Nothing
                    ' Add is retried until it returns a control, pumping window messages with
                    ' DoEvents between attempts.
                    Try
                        While (newDoRISHomeCBB Is Nothing)
                            newDoRISHomeCBB = standardBar.Controls.Add( _
                                Type:=Microsoft.Office.Core.MsoControlType.msoControlButton)
                            System.Windows.Forms.Application.DoEvents()
                        End While

673:                        DoRISHomeButton = newDoRISHomeCBB
674:                        DoRISHomeButton.Caption = "DoRIS Webclient"
675:                        DoRISHomeButton.TooltipText = "DoRIS Webclient wird geöffnet"
676:                        DoRISHomeButton.Enabled = True
677:                        DoRISHomeButton.Visible = True
678:                        DoRISHomeButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
679:                        DoRISHomeButton.Tag = "DoRISHome"
                        ' Read from the registry with "True" as the default for a missing key;
                        ' only the exact value "False" selects the built-in FaceId, so "false" or
                        ' "True" both lead to the pasted picture.
                        Dim customIconType As String = _
                            GetSetting("MIRES Outlook AddIn", "Application", _
                                       "GetCustomIcons", "True")

                        If (customIconType = "False") Then 'nur Text
                            DoRISHomeButton.FaceId = 461
                        Else 'Icon + Text
682:                            picture = getPicture()
683:                            System.Windows.Forms.Clipboard.SetDataObject(picture)
684:                            DoRISHomeButton.PasteFace()
                        End If

                    Catch ex As System.Exception
                        ' After a failure the partly set up button is deleted, so a
                        ' half-configured button does not stay on the bar.
                        MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbCrLf, _
                               MsgBoxStyle.Information, header)

                        ' newDoRISHomeCBB is still Nothing if the failure happened before Add
                        ' returned, and then there is nothing to delete.
                        If (Not (newDoRISHomeCBB Is Nothing)) Then
                            standardBar.Controls(newDoRISHomeCBB.Index).Delete()
                        End If
                    End Try
                End If

                ' Showing the bar can fail in some hosts; the error is ignored so button setup
                ' continues.
                Try
735:                    standardBar.Visible = True
                Catch ex As System.Exception

                End Try


                ' Because Add appends to the end of the bar, newly created controls end up in the
                ' order home button, host-specific controls from connectObj, settings button.
                addButtons()


                'Erstellen des Einstellungs-Buttons
                DoRISSettingsButton = standardBar.FindControl(Tag:="DoRISSettings")
                ' Same reuse-or-create pattern as the home button; its initial visibility comes
                ' from showSettingsButton, which handleVisibility re-reads at the end of startup.
                If (DoRISSettingsButton Is Nothing) Then

772:                    Dim newDoRISSettingsCBB As Microsoft.Office.Core.CommandBarControl = Nothing
                    Try
                        While (newDoRISSettingsCBB Is Nothing)
                            newDoRISSettingsCBB = standardBar.Controls.Add(Type:=Microsoft.Office.Core.MsoControlType.msoControlButton)

                            System.Windows.Forms.Application.DoEvents()
                        End While

773:                        DoRISSettingsButton = newDoRISSettingsCBB
774:                        DoRISSettingsButton.Caption = mainModul.SettingsCaption
775:                        DoRISSettingsButton.TooltipText = mainModul.settingsToolTip
776:                        DoRISSettingsButton.Enabled = True
777:                        DoRISSettingsButton.Visible = showSettingsButton
778:                        DoRISSettingsButton.Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonIconAndCaption
779:                        DoRISSettingsButton.Tag = "DoRISSettings"
                        ' The settings button uses a built-in FaceId only and never the custom
                        ' picture.
                        DoRISSettingsButton.FaceId = 439

                    Catch ex As System.Exception
                        MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message & vbCrLf, _
                               MsgBoxStyle.Information, header)

                        If (Not (newDoRISSettingsCBB Is Nothing)) Then
                            standardBar.Controls(newDoRISSettingsCBB.Index).Delete()
                        End If
                    End Try
                End If

            End If

            ' Runs even when no Standard bar was found; handleVisibility's own error suppression
            ' skips the step on the missing settings button.
            handleVisibility()

        Catch ee As System.Exception
846:            MsgBox("Error on startup! Line: " & Erl() & vbCrLf & Err().Description, MsgBoxStyle.Critical, header)
        End Try

    End Sub

#Region "Events for DocTypes:"

    ''' <summary>
    ''' The host raises OnUpdate often as its interface state changes; each time, connectObj
    ''' re-evaluates its selection with a Nothing argument, and the event is ignored until
    ''' connectObj exists.
    ''' </summary>
    Private Sub objOLCommandBars_OnUpdate() Handles objOLCommandBars.OnUpdate
        Try

            If connectObj Is Nothing Then Exit Sub
352:            connectObj.HandleSelectionChange(Nothing)

        Catch e As System.Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub

#End Region




#Region "Icons"

    ''' <summary>
    ''' Loads the picture lazily: doris_vb.ico if that file exists, otherwise the optionPage
    ''' picture, which is also used when loading the icon raises an error.
    ''' </summary>
    Private Function getPicture() As System.Drawing.Image

        Try
            If picture Is Nothing Then

                Try
                    ' The path is relative, so it is resolved against the process's current
                    ' directory.
                    If IO.File.Exists("doris_vb.ico") Then

                        Dim newIcon As System.Drawing.Icon
                        Dim IML As New System.Windows.Forms.ImageList

                        newIcon = New System.Drawing.Icon("doris_vb.ico")

                        ' Putting the icon into an ImageList turns it into an Image at the list's
                        ' ImageSize, which PasteFace can take from the clipboard.
                        IML.Images.Add(newIcon)

                        picture = IML.Images(0)
                    Else
                        picture = optionPage.PictureAddMail.Image
                    End If
                Catch ex As System.Exception
                    picture = optionPage.PictureAddMail.Image
                End Try
            End If

            Return picture

        Catch e As System.Exception
            MsgBox("Fehler in Zeile 665:" & e.Message, MsgBoxStyle.Information, header)
        End Try

        Return Nothing

    End Function


#End Region

#Region "Methods from interface:"

    ''' <summary>
    ''' Called from OnStartupComplete only after standardBar was found; connectObj adds its controls
    ''' and the bar is then made visible.
    ''' </summary>
    Private Sub addButtons()

        Try

            connectObj.addButtons(standardBar)

            standardBar.Visible = True

        Catch e As System.Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message & vbCrLf, _
                   MsgBoxStyle.Information, header)
        End Try

    End Sub

    ''' <summary>
    ''' Each call shows a new modal properties dialog and disposes it once it closes.
    ''' </summary>
    Friend Sub showFrmProp()
        Try
            frmProp = New frmProperties()
            frmProp.ShowDialog()
            frmProp.Dispose()

        Catch ex As System.Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, header)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the single frmLogin modally and returns its ret after it closes; the form is not
    ''' disposed, so it can be shown again.
    ''' </summary>
    Friend Function showLoginScreen() As Boolean

        frmLogin.ShowDialog()
        Return frmLogin.ret

    End Function

#End Region

#Region "DoRISVisibility"
    ''' <summary>
    ''' Reads the flags under the "MIRES Outlook AddIn" registry key, stores them in shared
    ''' variables and has connectObj apply them; with On Error Resume Next a failing step, such as a
    ''' missing settings button, is skipped.
    ''' </summary>
    Friend Sub handleVisibility()

        On Error Resume Next

        'Button zum Öffnen der Einstellungen:

        showSettingsButton = GetSetting("MIRES Outlook AddIn", "Application", _
                                           "ShowSettingsButton", "True")

        DoRISSettingsButton.Visible = showSettingsButton

        ' The "DD" default applies only when the key is missing; a key that exists but is empty is
        ' handled below.
        DocumentTypeDD = GetSetting("MIRES Outlook AddIn", "Application", _
                                       "DocumentType", "DD")
        DocumentTypeDV = GetSetting("MIRES Outlook AddIn", "Application", _
                                       "DocumentTypeDV", "")

        ' An empty stored value becomes "DD" and sets hasDoc to True; in every other case hasDoc
        ' keeps its earlier value.
        If (DocumentTypeDD = "") Then
            DocumentTypeDD = "DD"
            hasDoc = True
        End If

        ' hasWF is True exactly when DocumentTypeDV is non-empty, so a missing key, which yields
        ' "", gives False.
        If (DocumentTypeDV = "") Then
            hasWF = False
        Else
            hasWF = True
        End If

        ' connectObj applies the flags computed above to its own controls.
        connectObj.handleVisibility()

    End Sub
#End Region


#Region "nach Workitem suchen"
    ''' <summary>
    ''' Shows a new find dialog and turns the selected row into a Hashtable keyed by each column's
    ''' DataPropertyName in upper case. For example, a column "WorkItemId" holding "42" gives key
    ''' "WORKITEMID" with value "42". Returns Nothing on cancel or on any error.
    ''' </summary>
    Friend Function selectProcess() As System.Collections.Hashtable
        Try
900:            frmFind = New frmFind()
            ' Processes pending window messages before the modal dialog opens.
            System.Windows.Forms.Application.DoEvents()
902:            frmFind.ShowDialog()
903:            Dim datagridviewList As System.Windows.Forms.DataGridViewRow = frmFind.ret

            ' A dialog closed without a selection leaves ret at Nothing.
            If datagridviewList Is Nothing Then
                Return Nothing
            Else
                Try
                    ' Two columns whose names differ only in case, such as "Id" and "ID", make Add
                    ' raise an error, and the function then returns Nothing.
                    Dim resHash As System.Collections.Hashtable = New System.Collections.Hashtable

                    Dim curCell As System.Windows.Forms.DataGridViewCell
915:                    For Each curCell In datagridviewList.Cells
916:                        Dim fieldname As String = datagridviewList.DataGridView.Columns(curCell.ColumnIndex).DataPropertyName
                        Debug.Print(fieldname)
917:                        Dim valueOfCell As String = curCell.Value
918:                        resHash.Add(fieldname.ToUpper, valueOfCell)
                    Next
                    Return resHash
                Catch ex As System.Exception
                    MsgBox("Fehler in Zeile " & Erl() & ": " & ex.Message, MsgBoxStyle.Information, header)
                    Return Nothing
                End Try
            End If

        Catch e As System.Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)
            Return Nothing
        Finally
            ' Each call builds its own dialog and disposes and drops it here, replacing the
            ' instance made in OnConnection.
            If Not frmFind Is Nothing Then frmFind.Dispose()
            frmFind = Nothing

        End Try
    End Function
#End Region


#Region "Handles DoRISHome-Button"


    'Handles the doRISHome-Menu buttonclick-event
    '*********************************************************************'
    ':Purpose:      Is fired when the newMailMenu button claims its 'clicked' event.
    '*********************************************************************'
    ':Inputs:       Ctrl            :   The handle to the 'sender-button'.
    '               CancelDefault   :   True to permit or false to cancel the 'clicked' event.
    '*********************************************************************'
    ':Outputs:      The button is clicked and calls the 'newDoRISHomeButton_Click' sub.
    '*********************************************************************'
    ':Revision:     Revision#1
    '*********************************************************************'
    '               Revision#2
    '                   added element "find Process"
    '*********************************************************************'
    Private Sub newDoRISHomeButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) _
        Handles DoRISHomeButton.Click
        ' A new WebService is built for each click and given the current credentials and URL.
        Dim web As New WebService
        Try

            ' When loadSettings returns False the click ends without opening anything.
            If Not (DoRISSettings.loadSettings(False, True)) Then Exit Sub

829:            web.setUser(DoRISSettings.UserName)
830:            web.setPass(DoRISSettings.DecPwd)
831:            web.RootURL = DoRISSettings.Url

            ' Opens the web client in the browser control shared through mainModul.
            web.showDoRISHome(webBrowserMain)

        Catch e As System.Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)
        End Try

    End Sub


    ''' <summary>
    ''' Opens the properties dialog through showFrmProp.
    ''' </summary>
    Private Sub DoRISSettingsButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) _
        Handles DoRISSettingsButton.Click
        Try
            showFrmProp()
        Catch e As System.Exception
            MsgBox("Fehler in Zeile " & Erl() & ": " & e.Message, MsgBoxStyle.Information, header)
        End Try
    End Sub


    ''' <summary>
    ''' First tries the late-bound application.Application.name; if that access raises, it falls
    ''' back to application.name.
    ''' </summary>
    Private Function getApplicName(ByVal application As Object) As String
        Try
            Return application.Application.name
        Catch ex As System.Exception
            Return application.name
        End Try

    End Function

    ''' <summary>
    ''' Only signs out, with errors suppressed; the buttons are removed in OnBeginShutdown.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, _
                               ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        On Error Resume Next

        signOut()


    End Sub

    ''' <summary>
    ''' Chooses connectObj and the command bar collection by host name, then creates the shared
    ''' forms and signs in.
    ''' </summary>
    Public Sub OnConnection( _
                            ByVal application As Object, _
                            ByVal connectMode As Extensibility.ext_ConnectMode, _
                            ByVal addInInst As Object, ByRef custom As System.Array) _
                            Implements Extensibility.IDTExtensibility2.OnConnection

        Try

            ' The name is compared with exact, case-sensitive strings below.
            Dim applicationName As String = getApplicName(application)

            ' Outlook's command bars belong to the active explorer; with no explorer window
            ' objOLCommandBars stays Nothing and no buttons are added at startup.
            If (applicationName = "Outlook") Then
                connectObj = New Connect_Outlook()
205:                If (Not (application.ActiveExplorer() Is Nothing)) Then
206:                    objOLCommandBars = application.ActiveExplorer().CommandBars
                End If


            ElseIf (applicationName = "Microsoft Word") Then

                ' The late-bound property is tried first; if it raises, the same property is read
                ' through reflection with InvokeMember.
                Try
162:                    objOLCommandBars = application.commandBars
                Catch ex As System.Exception
165:                    objOLCommandBars = application.GetType().InvokeMember("CommandBars", _
                                         BindingFlags.GetProperty, Nothing, application, Nothing)
                End Try

                connectObj = New Connect_Word()



            ElseIf (applicationName = "Microsoft Excel") Then

                Try
172:                    objOLCommandBars = application.commandBars
                Catch ex As System.Exception

175:                    objOLCommandBars = application.GetType().InvokeMember("CommandBars", _
                                         BindingFlags.GetProperty, Nothing, application, Nothing)
                End Try

                connectObj = New Connect_Excel()

            ElseIf (applicationName = "Microsoft PowerPoint") Then
185:                objOLCommandBars = application.CommandBars
                connectObj = New Connect_PowerPoint()

            End If

            ' Runs before connectObj.init so the settings caption and tooltip are set before any
            ' buttons are built.
            init()


            connectObj.init(application)


            ' Forms are created only when missing, so an instance left from an earlier connection
            ' is reused.
            If (frmFind Is Nothing) Then
                frmFind = New frmFind()
            End If

            If (optionPage Is Nothing) Then
                optionPage = New optionPage()
            End If


            If (frmLogin Is Nothing) Then
                frmLogin = New frmLogin
            End If

            ' Runs last because it may show frmLogin, which is created just above.
            signIn()

        Catch e As System.Exception
            MsgBox("Error on OnConnection! Line: " & Erl() & vbCrLf & Err().Description, MsgBoxStyle.Critical, header)

        End Try

    End Sub


    Private Sub signOut()

    End Sub

    ''' <summary>
    ''' Loads the settings and, when ShowLoginScreen is "True", shows the login screen and keeps
    ''' its answer in loginRegistered.
    ''' </summary>
    Private Sub signIn()
        ' The result of loadSettings is not checked here; the login screen appears only when
        ' showLoginScreen is exactly "True".
        DoRISSettings.loadSettings(False, False)
        If DoRISSettings.showLoginScreen = "True" Then
            DoRISSettings.loginRegistered = showLoginScreen()
        End If
    End Sub


#End Region

End Class
