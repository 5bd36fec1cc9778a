' Acts as a SOAP client that sends a session id, a file name and the file's bytes to a remote
' uploadFile operation and gets back a Boolean, either by blocking or by an async call that raises
' an event. The constructor reads the endpoint from application settings. The shadowed Url and
' UseDefaultCredentials properties share the useDefaultCredentialsSetExplicitly flag, so
' credentials switched on automatically for a localhost endpoint are switched off again when the
' URL moves elsewhere. Async completion runs through OnuploadFileOperationCompleted, which wraps
' the base results in uploadFileCompletedEventArgs before raising uploadFileCompleted.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PlugIn
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PlugInSoapBinding", [Namespace]:="http://services.webclient.doris.example")>  _
    Public Class PlugInService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first async call and reused for every later one, so InvokeAsync always
        ''' gets the same callback instance.
        ''' </summary>
        Private uploadFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor switched default credentials on itself for a local URL;
        ''' any caller assignment through the shadowed UseDefaultCredentials sets it true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.DoRISOfficeAddIn_localhost_PlugInService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three must hold: the old URL is local, the caller never chose credentials,
                ' and the new URL is not local. MyBase is written directly because the shadowed
                ' setter would mark the choice as explicit.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on, the Url setter leaves the caller's credential choice alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event uploadFileCompleted As uploadFileCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.example", ResponseNamespace:="http://services.webclient.doris.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function uploadFile(ByVal soapSessionId As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal file() As Byte) As <System.Xml.Serialization.XmlElementAttribute("uploadFileReturn")> Boolean
            ' Invoke serializes the three arguments into the wrapped literal request, and
            ' results(0) holds the uploadFileReturn element.
            Dim results() As Object = Me.Invoke("uploadFile", New Object() {soapSessionId, fileName, file})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub uploadFileAsync(ByVal soapSessionId As String, ByVal fileName As String, ByVal file() As Byte)
            Me.uploadFileAsync(soapSessionId, fileName, file, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub uploadFileAsync(ByVal soapSessionId As String, ByVal fileName As String, ByVal file() As Byte, ByVal userState As Object)
            If (Me.uploadFileOperationCompleted Is Nothing) Then
                Me.uploadFileOperationCompleted = AddressOf Me.OnuploadFileOperationCompleted
            End If
            Me.InvokeAsync("uploadFile", New Object() {soapSessionId, fileName, file}, Me.uploadFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnuploadFileOperationCompleted(ByVal arg As Object)
            ' With no handlers attached, the completion is dropped, including any error it
            ' carries.
            If (Not (Me.uploadFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent uploadFileCompleted(Me, New uploadFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class uploadFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws the stored error, or an exception if the call was cancelled, so
                ' results(0) is read only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
End Namespace
