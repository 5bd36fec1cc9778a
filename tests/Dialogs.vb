''' <summary>
''' Answers the modal dialogs and message boxes that a test's call opens, as a user would: the
''' top-most one is handed to the test's answer and then cancelled if still open (an answer that
''' fails is recorded with the forms), and what each message box said is recorded.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Forms As New List(Of String)
    Private ReadOnly answer As Action(Of Form)
    Private ReadOnly seen As New HashSet(Of Form)
    Private ReadOnly answered As New HashSet(Of Form)
    Private WithEvents timer As New Timer With {.Interval = 20}

    Friend Sub New(Optional ByVal answer As Action(Of Form) = Nothing)
        Me.answer = answer
        timer.Start()
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        Dim form As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(open) open.Modal AndAlso open.Visible)
        If form Is Nothing Then Exit Sub
        If answered.Contains(form) Then
            ' Still open after its answer, as a form that was closed while it loaded.
            form.Close()
        ElseIf seen.Add(form) Then
            If form.GetType().Name = "MessageBoxForm" Then
                Messages.Add(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                answered.Add(form)
                form.BeginInvoke(New Action(AddressOf form.Close))
            Else
                Forms.Add(form.Name)
                form.BeginInvoke(New Action(Sub()
                                                Try
                                                    If answer IsNot Nothing Then answer(form)
                                                Catch ex As Exception
                                                    Forms.Add(ex.Message)
                                                End Try
                                                answered.Add(form)
                                                If form.Visible Then form.Close()
                                            End Sub))
            End If
        End If
    End Sub

    Friend Shared Sub Type(ByVal form As Form, ByVal control As String, ByVal text As String)
        form.Controls(control).Text = text
    End Sub

    Friend Shared Sub Click(ByVal form As Form, ByVal button As String)
        CType(form.Controls(button), Button).PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
