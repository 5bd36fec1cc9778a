Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' The add-in as the Office host stand-in starts it: its buttons and the host events they follow.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class HostTests

    <SetUp>
    Public Sub ClearSettings()
        Try
            DeleteSetting("MIRES Outlook AddIn")
        Catch ex As ArgumentException
        End Try
    End Sub

    Private Shared Function Captions(ByVal bar As CommandBar) As List(Of String)
        Return Enumerable.Range(1, bar.Controls.Count).Select(Function(i) bar.Controls(i).Caption).ToList()
    End Function

    <Test>
    Public Sub WordStartPutsTheDoRISButtonsOnTheStandardBar()
        Dim word As New Word.Application("Dokument1")
        Using dialogs As New Dialogs
            Host.StartAddIn(word)
            Assert.That(dialogs.Messages, [Is].Empty)
        End Using
        Assert.That(Captions(word.CommandBars("Standard")), [Is].EqualTo({"DoRIS Webclient", "Neues DoRIS Schriftstück", "Neuer DoRIS Vorgang", "Neues DoRIS Schriftstück in DoRIS Vorgang", "DoRIS Add-In Settings"}))
    End Sub

End Class
