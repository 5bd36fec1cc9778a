' Stand-in for HIRedemption, the third-party safe-mail-item COM library for Outlook that the add-in
' reads a mail's data and file through: everything comes from the mail itself.
Imports Microsoft.Office.Interop.Outlook

Namespace HIRedemption

    <System.Runtime.InteropServices.ProgId("HIRedemption.HISafeMailItem")>
    Public Class HISafeMailItem
        Public Property Item() As MailItem

        ''' <summary>Writes the mail in its RFC 822 text.</summary>
        Public Sub SaveAs(ByVal path As String)
            IO.File.WriteAllText(path, Item.Source)
        End Sub

        Public ReadOnly Property SenderName() As String
            Get
                Return Item.SenderName
            End Get
        End Property

        Public ReadOnly Property Subject() As String
            Get
                Return Item.Subject
            End Get
        End Property

        Public ReadOnly Property ReceivedTime() As Date
            Get
                Return Item.ReceivedTime
            End Get
        End Property
    End Class

End Namespace
