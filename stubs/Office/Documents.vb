' Stand-in for Office: the part of Word's, Excel's and PowerPoint's object models that the add-in
' calls. Each application's active document is the file that the host program was started with.
Imports Microsoft.Office.Core

Namespace OfficeHost

    Public MustInherit Class DocumentApplication
        Public ReadOnly Property Name() As String
        Public ReadOnly Property CommandBars() As New CommandBars

        Protected Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Application() As Object
            Get
                Return Me
            End Get
        End Property
    End Class

    ''' <summary>A document as a file: Path is "" while it was never saved.</summary>
    Public MustInherit Class HostDocument
        Public ReadOnly Property FullName() As String

        Protected Sub New(ByVal file As String)
            FullName = IO.Path.GetFullPath(file)
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return IO.Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return If(IO.File.Exists(FullName), IO.Path.GetDirectoryName(FullName), "")
            End Get
        End Property

        ''' <summary>What was typed since the last save; Nothing while there is none.</summary>
        Public Property UnsavedText() As String

        Public ReadOnly Property Saved() As Boolean
            Get
                Return UnsavedText Is Nothing
            End Get
        End Property

        ''' <summary>Writes what was typed to the file. A never saved document stays unsaved, as when its Save As dialog is cancelled.</summary>
        Public Sub Save()
            If Path = "" OrElse Saved Then Exit Sub
            IO.File.WriteAllText(FullName, UnsavedText)
            UnsavedText = Nothing
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Interop.Word
    Public Class Application
        Inherits OfficeHost.DocumentApplication
        Public ReadOnly Property ActiveDocument() As Document

        Public Sub New(ByVal file As String)
            MyBase.New("Microsoft Word")
            ActiveDocument = New Document(file)
        End Sub
    End Class

    Public Class Document
        Inherits OfficeHost.HostDocument
        Public Sub New(ByVal file As String)
            MyBase.New(file)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Excel
    Public Class Application
        Inherits OfficeHost.DocumentApplication
        Public ReadOnly Property ActiveWorkbook() As Workbook

        Public Sub New(ByVal file As String)
            MyBase.New("Microsoft Excel")
            ActiveWorkbook = New Workbook(file)
        End Sub
    End Class

    Public Class Workbook
        Inherits OfficeHost.HostDocument
        Public Sub New(ByVal file As String)
            MyBase.New(file)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Class Application
        Inherits OfficeHost.DocumentApplication
        Public ReadOnly Property ActivePresentation() As Presentation

        Public Sub New(ByVal file As String)
            MyBase.New("Microsoft PowerPoint")
            ActivePresentation = New Presentation(file)
        End Sub
    End Class

    Public Class Presentation
        Inherits OfficeHost.HostDocument
        Public Sub New(ByVal file As String)
            MyBase.New(file)
        End Sub
    End Class
End Namespace
