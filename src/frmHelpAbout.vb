''' <summary>
''' Holds the browser that the "DoRIS Webclient" button shares.
''' </summary>
Public Class frmHelpAbout

    Friend Function getWebBrowserControl() As WebBrowser
        Return WebBrowser1
    End Function

End Class
