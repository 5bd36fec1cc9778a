' Stand-in for Office: the part of Outlook's object model that the add-in calls, and the host's own
' calls (open a mail, select, switch folder, show a context menu, open the options) that raise its events.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
        olAppointmentItem = 1
    End Enum

    Public Enum OlObjectClass
        olAttachment = 5
        olMail = 43
    End Enum

    Public Class Application
        Public ReadOnly Property Name() As String = "Outlook"
        Public ReadOnly Property Inspectors() As New Inspectors
        Private ReadOnly explorer As New Explorer
        Private inspectorOpen As Inspector

        Public Event ItemContextMenuDisplay(ByVal CommandBar As CommandBar, ByVal Selection As Selection)
        Public Event AttachmentContextMenuDisplay(ByVal CommandBar As CommandBar, ByVal Attachments As AttachmentSelection)
        Public Event OptionsPagesAdd(ByVal Pages As PropertyPages)

        Public ReadOnly Property Application() As Application
            Get
                Return Me
            End Get
        End Property

        Public Function ActiveExplorer() As Explorer
            Return explorer
        End Function

        Public Function ActiveInspector() As Inspector
            Return inspectorOpen
        End Function

        ''' <summary>Opens a mail in an inspector; NewInspector comes first.</summary>
        Public Function OpenInspector(ByVal item As MailItem) As Inspector
            Dim inspector As New Inspector(item)
            Inspectors.OnNewInspector(inspector)
            inspectorOpen = inspector
            Return inspector
        End Function

        ''' <summary>
        ''' No event is raised on closing here, whereas Outlook's Inspector raises Close.
        ''' </summary>
        Public Sub CloseInspector()
            inspectorOpen = Nothing
        End Sub

        ''' <summary>A right-click on the selected items: the context bar as the add-ins left it.</summary>
        Public Function ShowItemContextMenu() As CommandBar
            Dim bar As New CommandBar("Context Menu")
            RaiseEvent ItemContextMenuDisplay(bar, explorer.Selection)
            Return bar
        End Function

        Public Function ShowAttachmentContextMenu(ByVal attachments As AttachmentSelection) As CommandBar
            Dim bar As New CommandBar("Context Menu")
            RaiseEvent AttachmentContextMenuDisplay(bar, attachments)
            Return bar
        End Function

        ''' <summary>Extras > Optionen: the pages the add-ins add.</summary>
        Public Function ShowOptions() As PropertyPages
            Dim pages As New PropertyPages
            RaiseEvent OptionsPagesAdd(pages)
            Return pages
        End Function
    End Class

    Public Class Explorer
        Public ReadOnly Property CommandBars() As New CommandBars
        Public ReadOnly Property Inbox() As New MAPIFolder("Posteingang", OlItemType.olMailItem)
        Public ReadOnly Property Calendar() As New MAPIFolder("Kalender", OlItemType.olAppointmentItem)
        Public Property CurrentFolder() As MAPIFolder = Inbox
        ''' <summary>
        ''' Settable here and replaced by SelectItems and SwitchFolder, whereas Explorer.Selection
        ''' is read-only in Outlook.
        ''' </summary>
        Public Property Selection() As New Selection

        Public Event SelectionChange()
        Public Event BeforeFolderSwitch(ByVal NewFolder As Object, ByRef Cancel As Boolean)
        Public Event FolderSwitch()

        Public Sub SwitchFolder(ByVal folder As MAPIFolder)
            Dim cancel As Boolean = False
            RaiseEvent BeforeFolderSwitch(folder, cancel)
            If cancel Then Exit Sub
            CurrentFolder = folder
            Selection = New Selection
            RaiseEvent FolderSwitch()
            CommandBars.Update()
        End Sub

        Public Sub SelectItems(ByVal ParamArray items() As Object)
            Selection = New Selection(items)
            RaiseEvent SelectionChange()
            CommandBars.Update()
        End Sub
    End Class

    Public Class Inspectors
        ''' <summary>
        ''' Only the NewInspector event is here; Outlook's Inspectors collection also has Count,
        ''' Item and Add.
        ''' </summary>
        Public Event NewInspector(ByVal Inspector As Inspector)

        Friend Sub OnNewInspector(ByVal inspector As Inspector)
            RaiseEvent NewInspector(inspector)
        End Sub
    End Class

    Public Class Inspector
        Public ReadOnly Property CommandBars() As New CommandBars
        Public ReadOnly Property CurrentItem() As Object

        Friend Sub New(ByVal item As Object)
            CurrentItem = item
        End Sub
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Name() As String
        Public ReadOnly Property DefaultItemType() As OlItemType

        Friend Sub New(ByVal name As String, ByVal defaultItemType As OlItemType)
            Me.Name = name
            Me.DefaultItemType = defaultItemType
        End Sub
    End Class

    Public Class Selection
        Private ReadOnly items As New List(Of Object)

        Public Sub New(ByVal ParamArray items() As Object)
            Me.items.AddRange(items)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As Object
            Return items(CInt(Index) - 1)
        End Function
    End Class

    Public Class AttachmentSelection
        Inherits Selection

        Public Sub New(ByVal ParamArray items() As Attachment)
            MyBase.New(items)
        End Sub
    End Class

    Public Class Attachment
        Public ReadOnly Property [Class]() As OlObjectClass = OlObjectClass.olAttachment
        Public ReadOnly Property FileName() As String

        Friend Sub New(ByVal fileName As String)
            Me.FileName = fileName
        End Sub
    End Class

    ''' <summary>A mail as read from its RFC 822 text: From, Subject, Date, the body and its attachments' file names.</summary>
    Public Class MailItem
        Public ReadOnly Property [Class]() As OlObjectClass = OlObjectClass.olMail
        Public ReadOnly Property Source() As String
        Public ReadOnly Property Subject() As String = ""
        Public ReadOnly Property SenderName() As String = ""
        Public ReadOnly Property ReceivedTime() As Date
        Public ReadOnly Property Body() As String = ""
        ''' <summary>
        ''' A zero-based List here, whereas Outlook's MailItem.Attachments is a collection counted
        ''' from 1.
        ''' </summary>
        Public ReadOnly Property Attachments() As New List(Of Attachment)

        Public Sub New(ByVal source As String)
            Me.Source = source
            Dim text As String = source.Replace(vbCrLf, vbLf)
            Dim split As Integer = text.IndexOf(vbLf & vbLf)
            If split < 0 Then split = text.Length
            Body = text.Substring(Math.Min(split + 2, text.Length))
            For Each line As String In Regex.Replace(text.Substring(0, split), "\n[ \t]+", " ").Split(CChar(vbLf))
                Dim colon As Integer = line.IndexOf(":")
                If colon < 0 Then Continue For
                Dim value As String = line.Substring(colon + 1).Trim
                Select Case line.Substring(0, colon).ToLower
                    Case "from" : SenderName = value.Split("<"c)(0).Trim.Trim(""""c)
                    Case "subject" : Subject = value
                    Case "date" : Date.TryParse(Regex.Replace(value, "\s*\(.*\)$", ""), ReceivedTime)
                End Select
            Next
            For Each name As Match In Regex.Matches(Body, "filename=""?([^""\r\n;]+)")
                Attachments.Add(New Attachment(name.Groups(1).Value))
            Next
        End Sub
    End Class

    Public Class PropertyPages
        Public ReadOnly Pages As New List(Of KeyValuePair(Of String, Object))

        Public Sub Add(ByVal Page As Object, ByVal Title As String)
            Pages.Add(New KeyValuePair(Of String, Object)(Title, Page))
        End Sub
    End Class

End Namespace
