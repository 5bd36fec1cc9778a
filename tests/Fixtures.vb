Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The steps the tests share: a clean settings store before each test, the add-in started as the
''' Office host stand-in starts it, and the sample mail.
''' </summary>
<Apartment(Threading.ApartmentState.STA)>
Public MustInherit Class AddInTests
    Protected Shared ReadOnly Repository As String = FindRepository()

    Private Shared Function FindRepository() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(folder, "stubs"))
            folder = IO.Path.GetDirectoryName(folder.TrimEnd("/"c))
        End While
        Return folder
    End Function

    <SetUp>
    Public Sub ClearSettings()
        Try
            DeleteSetting("MIRES Outlook AddIn")
        Catch ex As ArgumentException
        End Try
    End Sub

    Protected Shared Sub Setting(ByVal key As String, ByVal value As String)
        SaveSetting("MIRES Outlook AddIn", "Application", key, value)
    End Sub

    Protected Shared Function Mail() As Outlook.MailItem
        Return New Outlook.MailItem(IO.File.ReadAllText(IO.Path.Combine(Repository, "tests", "data", "Anfrage.eml")))
    End Function

    ''' <summary>Starts the add-in in the application; a message on the way fails the test.</summary>
    Protected Shared Function Start(ByVal application As Object) As Extensibility.IDTExtensibility2
        Using dialogs As New Dialogs
            Start = Host.StartAddIn(application)
            Assert.That(dialogs.Messages, [Is].Empty)
        End Using
    End Function

    Protected Shared Function Captions(ByVal bar As CommandBar) As List(Of String)
        Return Enumerable.Range(1, bar.Controls.Count).Select(Function(i) bar.Controls(i).Caption).ToList()
    End Function

    Protected Shared Function Control(ByVal bar As CommandBar, ByVal caption As String) As CommandBarControl
        Return Enumerable.Range(1, bar.Controls.Count).Select(Function(i) bar.Controls(i)).Single(Function(c) c.Caption = caption)
    End Function
End Class
