' Stand-in for Office: the command bars of Microsoft.Office.Core, as the Office host programs keep them.
Namespace Microsoft.Office.Core

    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    Public Class CommandBars
        Private ReadOnly bars As New List(Of CommandBar)

        Public Event OnUpdate()

        ''' <summary>Every application, explorer and inspector starts with a "Standard" bar.</summary>
        Public Sub New()
            bars.Add(New CommandBar("Standard"))
        End Sub

        ''' <summary>A bar by its name or by its 1-based place.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                ' A name that no bar has gives Nothing in this stub, unlike Office, which raises
                ' an error. Also, only the single "Standard" bar exists here.
                If TypeOf Index Is String Then
                    Return bars.Find(Function(bar) bar.Name = Index)
                End If
                Return bars(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return bars.Count
            End Get
        End Property

        ''' <summary>The host's own call, as after every change of what the user sees.</summary>
        Public Sub Update()
            RaiseEvent OnUpdate()
        End Sub
    End Class

    Public Class CommandBar
        Private myVisible As Boolean = True

        ''' <summary>Raised for the host window whenever a control on the bar changes.</summary>
        Public Event Changed()

        Public ReadOnly Property Name() As String
        Public ReadOnly Property Controls() As New CommandBarControls(Me)

        Friend Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        Public Property Visible() As Boolean
            Get
                Return myVisible
            End Get
            Set(ByVal value As Boolean)
                myVisible = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The first control whose Tag fits; Nothing when none does.</summary>
        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing, Optional ByVal Recursive As Object = Nothing) As CommandBarControl
            ' Only Tag is compared here, and with no Tag the first control is returned. Office
            ' also filters by Type, Id and Visible and searches sub-menus when Recursive is set,
            ' all of which this stub ignores.
            For Each control As CommandBarControl In Controls.All
                If Tag Is Nothing OrElse control.Tag = Tag Then Return control
            Next
            Return Nothing
        End Function

        Friend Sub OnChanged()
            RaiseEvent Changed()
        End Sub
    End Class

    Public Class CommandBarControls
        Private ReadOnly bar As CommandBar
        Friend ReadOnly All As New List(Of CommandBarControl)

        Friend Sub New(ByVal bar As CommandBar)
            Me.bar = bar
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBarControl
            Get
                Return All(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return All.Count
            End Get
        End Property

        Public Function Add(Optional ByVal Type As Object = MsoControlType.msoControlButton, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            ' Every call appends a plain button at the end, whatever Type, Id, Before or Temporary
            ' say. Office instead makes the control type asked for and places it before Before.
            Dim control As New CommandBarButton(bar)
            All.Add(control)
            bar.OnChanged()
            Return control
        End Function
    End Class

    Public Class CommandBarControl
        Protected ReadOnly bar As CommandBar
        Private myCaption As String = ""
        Private myTooltipText As String = ""
        Private myVisible As Boolean = True
        Private myEnabled As Boolean = True

        Public Property Tag() As String = ""

        Friend Sub New(ByVal bar As CommandBar)
            Me.bar = bar
        End Sub

        Public Property Caption() As String
            Get
                Return myCaption
            End Get
            Set(ByVal value As String)
                myCaption = value
                bar.OnChanged()
            End Set
        End Property

        Public Property TooltipText() As String
            Get
                Return myTooltipText
            End Get
            Set(ByVal value As String)
                myTooltipText = value
                bar.OnChanged()
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return myVisible
            End Get
            Set(ByVal value As Boolean)
                myVisible = value
                bar.OnChanged()
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return myEnabled
            End Get
            Set(ByVal value As Boolean)
                myEnabled = value
                bar.OnChanged()
            End Set
        End Property

        ''' <summary>The control's 1-based place on its bar.</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return bar.Controls.All.IndexOf(Me) + 1
            End Get
        End Property

        Public Sub Delete()
            bar.Controls.All.Remove(Me)
            bar.OnChanged()
        End Sub

        ''' <summary>What a user's click does.</summary>
        Public Overridable Sub Execute()
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl

        Public Property Style() As MsoButtonStyle
        Public Property FaceId() As Integer

        ''' <summary>The picture on the clipboard that PasteFace made the button's face.</summary>
        Public Property Face() As System.Drawing.Image

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal bar As CommandBar)
            MyBase.New(bar)
        End Sub

        Public Sub PasteFace()
            Face = Clipboard.GetImage()
            bar.OnChanged()
        End Sub

        Public Overrides Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

End Namespace
