Imports System.Runtime.InteropServices

''' <summary>
''' The state that the host classes, the forms and the web service share, and the helpers they
''' all call.
''' </summary>
Module mainModul
    Friend connectMain As Connect
    Friend webBrowserMain As WebBrowser
    Friend header As String = "DoRIS Add-In"

    Friend SettingsCaption As String
    Friend settingsToolTip As String
    Friend newDocumentCaption As String
    Friend newDocumentToolTip As String
    Friend newProcessCaption As String
    Friend newProcessToolTip As String
    Friend addProcessCaption As String
    Friend addProcessToolTip As String

    Friend faceIdNewDoc As Integer = 2520
    Friend faceIdNewProc As Integer = 1695
    Friend faceIdAddProc As Integer = 1696

    Friend Declare Auto Function FindWindow Lib "user32.dll" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hWnd As IntPtr) As Boolean

    Friend Sub setWindowForeground(ByVal handle As IntPtr)
        SetForegroundWindow(handle)
    End Sub

    ''' <summary>
    ''' The add-in's assembly version, shown in every message box header.
    ''' </summary>
    Friend Function getVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' False, after a message, when no document type is set.
    ''' </summary>
    Friend Function plausi(ByVal documentType As String) As Boolean
        If documentType Is Nothing OrElse documentType.Trim.Length = 0 Then
            MsgBox("Es ist kein Dokumenttyp eingestellt. Bitte tragen Sie ihn in den Einstellungen ein.", MsgBoxStyle.Information, header)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The server root that "services/..." and "af/jsp/..." are appended to: the URL up to
    ''' "af/jsp/" where it holds that, always ending in "/".
    ''' </summary>
    Friend Function getURLSOAP(ByVal url As String) As String
        Dim index As Integer = url.IndexOf("af/jsp/", StringComparison.CurrentCultureIgnoreCase)
        If index > -1 Then url = url.Substring(0, index)
        If Not url.EndsWith("/") Then url &= "/"
        Return url
    End Function

    Friend Function getSOAP1Client() As SOAP1.SOAP1Service
        Return newClient(Of SOAP1.SOAP1Service)()
    End Function

    Friend Function getPluginClient() As PlugIn.PlugInService
        Return newClient(Of PlugIn.PlugInService)()
    End Function

    ''' <summary>
    ''' A new client with the proxy from the settings when ProxyAvailable is True; Nothing, after a
    ''' message, when it can't be made.
    ''' </summary>
    Private Function newClient(Of T As {System.Web.Services.Protocols.HttpWebClientProtocol, New})() As T
        Try
            Dim client As New T
            If CBool(DoRISSettings.proxyAvailable) Then
                Dim proxy As System.Net.WebProxy
                If DoRISSettings.proxyURI <> "" Then
                    proxy = New System.Net.WebProxy(DoRISSettings.proxyURI)
                Else
                    proxy = New System.Net.WebProxy(DoRISSettings.proxyAdress, CInt(DoRISSettings.proxyPort))
                End If
                If CBool(DoRISSettings.proxyWinAuth) Then
                    proxy.UseDefaultCredentials = True
                ElseIf CBool(DoRISSettings.proxyNetAuth) Then
                    proxy.Credentials = New System.Net.NetworkCredential(DoRISSettings.proxyUsername, RndCrypt(DoRISSettings.proxyPasswordCod, "DoRIS/MIRES"), DoRISSettings.proxyDomain)
                End If
                client.Proxy = proxy
            End If
            Return client
        Catch ex As Exception
            MsgBox("Fehler beim Aufruf von SOAP" & vbNewLine & ex.Message, MsgBoxStyle.Critical, header)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores user name and password where DoRISSettings.loadSettings reads them.
    ''' </summary>
    Friend Sub saveLogin(ByVal userName As String, ByVal password As String)
        SaveSetting("MIRES Outlook AddIn", "Application", "UserName", userName)
        SaveSetting("MIRES Outlook AddIn", "Application", "Password", RndCrypt(password, "DoRIS/MIRES"))
    End Sub
End Module
