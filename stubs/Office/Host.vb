' Stand-in for Office: the host program. It loads the add-in as Office loads a registered COM add-in
' and shows the host's window: its command bars and, for Outlook, the folders, mails and inspectors.
'   mono Office.exe Outlook [mail.eml ...]
'   mono Office.exe Word|Excel|PowerPoint [file]
Imports Extensibility
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

Public Module Host
    Private custom As Array = New Object() {}

    <STAThread>
    Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.Error.WriteLine("mono Office.exe Outlook [mail.eml ...] | Word|Excel|PowerPoint [file]")
            Exit Sub
        End If
        Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DoRISOutlookAddIn.dll"))
        Dim file As String = If(args.Length > 1, args(1), "Dokument1")
        Dim application As Object
        Select Case args(0)
            Case "Word" : application = New Microsoft.Office.Interop.Word.Application(file)
            Case "Excel" : application = New Microsoft.Office.Interop.Excel.Application(file)
            Case "PowerPoint" : application = New Microsoft.Office.Interop.PowerPoint.Application(file)
            Case Else : application = New Outlook.Application
        End Select
        Dim window As New HostWindow(application, args.Skip(1).Select(Function(path) New Outlook.MailItem(IO.File.ReadAllText(path))))
        Dim addIn As IDTExtensibility2 = StartAddIn(application)
        System.Windows.Forms.Application.Run(window)
        StopAddIn(addIn)
    End Sub

    ''' <summary>Creates the add-in by its ProgId and connects it, as Office does at its start.</summary>
    Public Function StartAddIn(ByVal application As Object) As IDTExtensibility2
        Dim addIn As IDTExtensibility2 = CreateObject("DoRISOutlookAddIn.Connect")
        ' This stub passes Nothing as the AddInInst argument of OnConnection, unlike Office, which
        ' passes the COMAddIn object that stands for the add-in being connected.
        addIn.OnConnection(application, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        Return addIn
    End Function

    Public Sub StopAddIn(ByVal addIn As IDTExtensibility2)
        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
    End Sub

    ''' <summary>Shows the controls of a bar as items, kept in step with the bar; a click is the control's Execute.</summary>
    Friend Sub ShowBar(ByVal bar As CommandBar, ByVal items As ToolStripItemCollection)
        Dim fill As Action =
            Sub()
                items.Clear()
                For i As Integer = 1 To bar.Controls.Count
                    Dim control As CommandBarControl = bar.Controls(i)
                    Dim item As New ToolStripButton(control.Caption) With {.ToolTipText = control.TooltipText, .Visible = control.Visible, .Enabled = control.Enabled}
                    AddHandler item.Click, Sub() control.Execute()
                    items.Add(item)
                Next
            End Sub
        AddHandler bar.Changed, Sub() fill()
        fill()
    End Sub

    Friend Sub ShowBars(ByVal bars As CommandBars, ByVal form As Form)
        For i As Integer = 1 To bars.Count
            Dim strip As New ToolStrip With {.Dock = DockStyle.Top}
            ShowBar(bars(i), strip.Items)
            form.Controls.Add(strip)
        Next
    End Sub

    Friend Sub ShowPopup(ByVal bar As CommandBar, ByVal owner As Control)
        Dim menu As New ContextMenuStrip
        ShowBar(bar, menu.Items)
        menu.Show(owner, owner.PointToClient(Cursor.Position))
    End Sub
End Module

Friend Class HostWindow
    Inherits Form

    Friend Sub New(ByVal application As Object, ByVal mails As IEnumerable(Of Outlook.MailItem))
        Text = application.Name
        Size = New Drawing.Size(900, 500)
        If TypeOf application Is Outlook.Application Then
            ShowOutlook(application, mails.ToList())
        Else
            Dim document As Object = If(application.Name = "Microsoft Word", application.ActiveDocument, If(application.Name = "Microsoft Excel", application.ActiveWorkbook, application.ActivePresentation))
            Controls.Add(New Label With {.Dock = DockStyle.Fill, .Text = document.FullName & If(document.Path = "", " (nicht gespeichert)", "")})
            ShowBars(application.CommandBars, Me)
        End If
    End Sub

    Private Sub ShowOutlook(ByVal outlook As Outlook.Application, ByVal mails As List(Of Outlook.MailItem))
        Dim explorer As Outlook.Explorer = outlook.ActiveExplorer()
        Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
        list.Columns.Add("Betreff", 400)
        list.Columns.Add("Von", 200)
        list.Columns.Add("Erhalten", 150)
        Dim items() As ListViewItem = mails.Select(Function(mail) New ListViewItem({mail.Subject, mail.SenderName, mail.ReceivedTime.ToString("g")}) With {.Tag = mail}).ToArray()
        Dim folders As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        folders.Items.AddRange({explorer.Inbox.Name, explorer.Calendar.Name})
        folders.SelectedIndex = 0
        AddHandler folders.SelectedIndexChanged,
            Sub()
                explorer.SwitchFolder(If(folders.SelectedIndex = 0, explorer.Inbox, explorer.Calendar))
                list.Items.Clear()
                If folders.SelectedIndex = 0 Then list.Items.AddRange(items)
            End Sub
        list.Items.AddRange(items)
        AddHandler list.SelectedIndexChanged, Sub() explorer.SelectItems(list.SelectedItems.Cast(Of ListViewItem).Select(Function(item) item.Tag).ToArray())
        AddHandler list.MouseUp, Sub(sender, e) If e.Button = MouseButtons.Right AndAlso list.SelectedItems.Count > 0 Then ShowPopup(outlook.ShowItemContextMenu(), list)
        AddHandler list.DoubleClick, Sub() If list.SelectedItems.Count = 1 Then ShowInspector(outlook, list.SelectedItems(0).Tag)
        Controls.Add(list)
        Controls.Add(folders)
        ShowBars(explorer.CommandBars, Me)
        Dim options As New ToolStripMenuItem("Optionen")
        AddHandler options.Click, Sub() ShowOptions(outlook.ShowOptions())
        Dim menu As New MenuStrip
        menu.Items.Add(New ToolStripMenuItem("Extras", Nothing, options))
        Controls.Add(menu)
        AddHandler Shown, Sub() explorer.CommandBars.Update()
    End Sub

    Private Sub ShowInspector(ByVal outlook As Outlook.Application, ByVal mail As Outlook.MailItem)
        Dim inspector As Outlook.Inspector = outlook.OpenInspector(mail)
        Dim window As New Form With {.Text = mail.Subject, .Size = New Drawing.Size(700, 500)}
        Dim attachments As New ListBox With {.Dock = DockStyle.Bottom, .Height = 80}
        attachments.Items.AddRange(mail.Attachments.Select(Function(attachment) attachment.FileName).ToArray())
        AddHandler attachments.MouseUp, Sub(sender, e) If e.Button = MouseButtons.Right AndAlso attachments.SelectedIndex >= 0 Then ShowPopup(outlook.ShowAttachmentContextMenu(New Outlook.AttachmentSelection(mail.Attachments(attachments.SelectedIndex))), attachments)
        window.Controls.Add(New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Text = mail.Body})
        window.Controls.Add(attachments)
        ShowBars(inspector.CommandBars, window)
        AddHandler window.FormClosed, Sub() outlook.CloseInspector()
        window.Show(Me)
    End Sub

    Private Sub ShowOptions(ByVal pages As Outlook.PropertyPages)
        Dim dialog As New Form With {.Text = "Optionen", .Size = New Drawing.Size(500, 400)}
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        For Each page In pages.Pages
            Dim tab As New TabPage(page.Key)
            page.Value.Dock = DockStyle.Fill
            tab.Controls.Add(page.Value)
            tabs.TabPages.Add(tab)
        Next
        dialog.Controls.Add(tabs)
        dialog.ShowDialog(Me)
    End Sub
End Class
