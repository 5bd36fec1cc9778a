' Acts as a SOAP client for eleven remote operations reached over HTTP at a URL read from
' application settings. Each operation has four pieces: a blocking method that serializes its
' arguments and returns the reply, two Async overloads that start the same call without waiting,
' and a private handler that turns the finished call into a public Completed event. Every
' operation sends username and password as its first two arguments. All calls on one instance
' share its Url and credential settings, and the credential flag only stays consistent if Url and
' UseDefaultCredentials are changed through this class's own shadowing properties.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SOAP1
    
    ''' <summary>
    ''' The binding name and namespace set the XML namespace that every request and response below
    ''' uses; a mismatch with the server means replies cannot be read. Inheriting
    ''' SoapHttpClientProtocol supplies Invoke, InvokeAsync, CancelAsync, Url and
    ''' UseDefaultCredentials, which this class wraps.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SOAP1SoapBinding", [Namespace]:="http://services.webclient.doris.qualelio.com")>  _
    Public Class SOAP1Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each OperationCompleted field holds the callback delegate that InvokeAsync fires when
        ''' that operation finishes. It stays Nothing until the first Async call of that operation,
        ''' and later calls reuse the same delegate.
        ''' </summary>
        Private getFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getDocumentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private modifyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private addNewOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getDokumentOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getQueryResultOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getPDFOperationCompleted As System.Threading.SendOrPostCallback
        
        Private modifyFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private addNewFileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getJDBCQueryResultOperationCompleted As System.Threading.SendOrPostCallback
        
        Private emailSendDocumentLinkOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen credentials, or the constructor treated them as fixed;
        ''' False only while default credentials were switched on automatically for a local URL. The
        ''' Url setter may undo that automatic choice only while this is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' After construction the Url comes from settings and the credential flag is set according
        ''' to whether that URL counts as local.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigning Me.Url goes through the shadowing setter below. That setter runs while the
            ' flag still holds the Boolean default False.
            Me.Url = My.MySettings.Default.DoRISOfficeAddIn_localhost1_SOAP1Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The UseDefaultCredentials setter has just set the flag to True, so it is reset
                ' here. That makes the choice count as automatic, and a later move to a non-local
                ' Url can undo it.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local settings URL the flag is True, so the Url setter never changes
                ' credentials on its own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property only for references typed as this class. Code that sets
        ''' Url through a base-class reference skips the credential logic in this setter.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is set directly so the explicit flag stays False. This
                    ' keeps the reset counted as automatic rather than as a caller's choice.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base Url is stored last, because the check above has to compare the old URL
                ' with the new one.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment through this property, True or False, marks credentials as chosen by the
        ''' caller. After that, the Url setter leaves them alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Setting the flag after the base value is what stops a later Url change from
                ' overriding the caller's choice.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each Completed event is raised from its private OnXxxOperationCompleted handler when the
        ''' matching Async call finishes. When no handler is attached, the completion is dropped
        ''' without building event arguments.
        ''' </summary>
        Public Event getFileCompleted As getFileCompletedEventHandler
        
        Public Event getDocumentCompleted As getDocumentCompletedEventHandler
        
        Public Event modifyCompleted As modifyCompletedEventHandler
        
        Public Event addNewCompleted As addNewCompletedEventHandler
        
        Public Event getDokumentCompleted As getDokumentCompletedEventHandler
        
        Public Event getQueryResultCompleted As getQueryResultCompletedEventHandler
        
        Public Event getPDFCompleted As getPDFCompletedEventHandler
        
        Public Event modifyFileCompleted As modifyFileCompletedEventHandler
        
        Public Event addNewFileCompleted As addNewFileCompletedEventHandler
        
        Public Event getJDBCQueryResultCompleted As getJDBCQueryResultCompletedEventHandler
        
        Public Event emailSendDocumentLinkCompleted As emailSendDocumentLinkCompletedEventHandler
        
        ''' <summary>
        ''' Document style with literal use and wrapped parameters puts the parameters as child
        ''' elements inside a request element named after the operation, in the given namespace. The
        ''' reply's getFileReturn element is read as base64 text and decoded into a byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getFile(ByVal username As String, ByVal password As String, ByVal query As String, ByVal field As String) As <System.Xml.Serialization.XmlElementAttribute("getFileReturn", DataType:="base64Binary")> Byte()
            ' Invoke finds the operation by this name and maps the object array by position onto
            ' this method's parameters. Renaming the string or reordering the array breaks
            ' serialization. The call blocks until the reply arrives, and it throws on a SOAP
            ' fault or a transport error.
            Dim results() As Object = Me.Invoke("getFile", New Object() {username, password, query, field})
            ' With wrapped parameters and no ByRef arguments, the reply holds a single value, so
            ' element 0 is the return value.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState. Such a call can't be told apart from other Nothing-state
        ''' calls in the event arguments, and CancelAsync can't target it by state.
        ''' </summary>
        Public Overloads Sub getFileAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal field As String)
            Me.getFileAsync(username, password, query, field, Nothing)
        End Sub
        
        Public Overloads Sub getFileAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal field As String, ByVal userState As Object)
            ' The delegate is created lazily and kept, so every getFile call made asynchronously
            ' shares one callback instance.
            If (Me.getFileOperationCompleted Is Nothing) Then
                Me.getFileOperationCompleted = AddressOf Me.OngetFileOperationCompleted
            End If
            ' Returns at once. The same positional argument array as the blocking getFile is sent,
            ' and userState comes back unchanged in the completion event arguments.
            Me.InvokeAsync("getFile", New Object() {username, password, query, field}, Me.getFileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync passes an InvokeCompletedEventArgs as a plain Object, so this handler casts
        ''' it back before use.
        ''' </summary>
        Private Sub OngetFileOperationCompleted(ByVal arg As Object)
            ' getFileCompletedEvent is the hidden delegate field the language creates behind the
            ' getFileCompleted event; it is Nothing while no handler is attached.
            If (Not (Me.getFileCompletedEvent) Is Nothing) Then
                ' Results, Error, Cancelled and UserState are copied into the operation-specific
                ' argument type. A failed or cancelled call therefore still raises the event, with
                ' Error or Cancelled set.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getFileCompleted(Me, New getFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' fieldNames is marked as an XML element, so each array item is sent as its own repeated
        ''' fieldNames element instead of inside one wrapping element. The reply's repeated
        ''' getDocumentReturn elements become the returned String array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getDocument(ByVal username As String, ByVal password As String, ByVal query As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String) As <System.Xml.Serialization.XmlElementAttribute("getDocumentReturn")> String()
            Dim results() As Object = Me.Invoke("getDocument", New Object() {username, password, query, fieldNames})
            ' The cast only succeeds if element 0 holds a String array; the result array keeps the
            ' order in which the reply listed the values.
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub getDocumentAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String)
            Me.getDocumentAsync(username, password, query, fieldNames, Nothing)
        End Sub
        
        Public Overloads Sub getDocumentAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal userState As Object)
            If (Me.getDocumentOperationCompleted Is Nothing) Then
                Me.getDocumentOperationCompleted = AddressOf Me.OngetDocumentOperationCompleted
            End If
            Me.InvokeAsync("getDocument", New Object() {username, password, query, fieldNames}, Me.getDocumentOperationCompleted, userState)
        End Sub
        
        Private Sub OngetDocumentOperationCompleted(ByVal arg As Object)
            If (Not (Me.getDocumentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getDocumentCompleted(Me, New getDocumentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' fieldNames and fieldValues go out as two separate runs of repeated elements. Nothing in
        ''' this method checks that they have the same length or pair them up; the two arrays are
        ''' sent exactly as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function modify(ByVal username As String, ByVal password As String, ByVal query As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String, <System.Xml.Serialization.XmlElementAttribute("fieldValues")> ByVal fieldValues() As String) As <System.Xml.Serialization.XmlElementAttribute("modifyReturn")> Boolean
            Dim results() As Object = Me.Invoke("modify", New Object() {username, password, query, fieldNames, fieldValues})
            ' The Boolean comes from the modifyReturn element of the reply. A SOAP fault raises an
            ' exception from Invoke rather than returning False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub modifyAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal fieldValues() As String)
            Me.modifyAsync(username, password, query, fieldNames, fieldValues, Nothing)
        End Sub
        
        Public Overloads Sub modifyAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal fieldValues() As String, ByVal userState As Object)
            If (Me.modifyOperationCompleted Is Nothing) Then
                Me.modifyOperationCompleted = AddressOf Me.OnmodifyOperationCompleted
            End If
            Me.InvokeAsync("modify", New Object() {username, password, query, fieldNames, fieldValues}, Me.modifyOperationCompleted, userState)
        End Sub
        
        Private Sub OnmodifyOperationCompleted(ByVal arg As Object)
            If (Not (Me.modifyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent modifyCompleted(Me, New modifyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike modify, addNew sends no query argument: only the credentials and the two field
        ''' arrays.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function addNew(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String, <System.Xml.Serialization.XmlElementAttribute("fieldValues")> ByVal fieldValues() As String) As <System.Xml.Serialization.XmlElementAttribute("addNewReturn")> Boolean
            ' The array has four elements in parameter order, without a query. Adding one here
            ' without changing the signature would make Invoke fail.
            Dim results() As Object = Me.Invoke("addNew", New Object() {username, password, fieldNames, fieldValues})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub addNewAsync(ByVal username As String, ByVal password As String, ByVal fieldNames() As String, ByVal fieldValues() As String)
            Me.addNewAsync(username, password, fieldNames, fieldValues, Nothing)
        End Sub
        
        Public Overloads Sub addNewAsync(ByVal username As String, ByVal password As String, ByVal fieldNames() As String, ByVal fieldValues() As String, ByVal userState As Object)
            If (Me.addNewOperationCompleted Is Nothing) Then
                Me.addNewOperationCompleted = AddressOf Me.OnaddNewOperationCompleted
            End If
            Me.InvokeAsync("addNew", New Object() {username, password, fieldNames, fieldValues}, Me.addNewOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddNewOperationCompleted(ByVal arg As Object)
            If (Not (Me.addNewCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent addNewCompleted(Me, New addNewCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as getDocument (credentials, query, repeated fieldNames elements, String
        ''' array result), but it goes to the operation named getDokument and reads
        ''' getDokumentReturn elements. Switching between the two changes which remote operation
        ''' runs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getDokument(ByVal username As String, ByVal password As String, ByVal query As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String) As <System.Xml.Serialization.XmlElementAttribute("getDokumentReturn")> String()
            Dim results() As Object = Me.Invoke("getDokument", New Object() {username, password, query, fieldNames})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub getDokumentAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String)
            Me.getDokumentAsync(username, password, query, fieldNames, Nothing)
        End Sub
        
        Public Overloads Sub getDokumentAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal userState As Object)
            If (Me.getDokumentOperationCompleted Is Nothing) Then
                Me.getDokumentOperationCompleted = AddressOf Me.OngetDokumentOperationCompleted
            End If
            Me.InvokeAsync("getDokument", New Object() {username, password, query, fieldNames}, Me.getDokumentOperationCompleted, userState)
        End Sub
        
        Private Sub OngetDokumentOperationCompleted(ByVal arg As Object)
            If (Not (Me.getDokumentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getDokumentCompleted(Me, New getDokumentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' startIndex and endIndex are sent as plain integer elements. No range or order check
        ''' happens here, so for example 10 and 5 are passed through to the server as-is.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getQueryResult(ByVal username As String, ByVal password As String, ByVal query As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String, ByVal startIndex As Integer, ByVal endIndex As Integer) As <System.Xml.Serialization.XmlElementAttribute("getQueryResultReturn")> String()
            ' The six-element array follows the parameter order exactly, with the two index
            ' integers boxed into the Object array.
            Dim results() As Object = Me.Invoke("getQueryResult", New Object() {username, password, query, fieldNames, startIndex, endIndex})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub getQueryResultAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal startIndex As Integer, ByVal endIndex As Integer)
            Me.getQueryResultAsync(username, password, query, fieldNames, startIndex, endIndex, Nothing)
        End Sub
        
        Public Overloads Sub getQueryResultAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal userState As Object)
            If (Me.getQueryResultOperationCompleted Is Nothing) Then
                Me.getQueryResultOperationCompleted = AddressOf Me.OngetQueryResultOperationCompleted
            End If
            Me.InvokeAsync("getQueryResult", New Object() {username, password, query, fieldNames, startIndex, endIndex}, Me.getQueryResultOperationCompleted, userState)
        End Sub
        
        Private Sub OngetQueryResultOperationCompleted(ByVal arg As Object)
            If (Not (Me.getQueryResultCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getQueryResultCompleted(Me, New getQueryResultCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' param is a single string element. As with getFile, the reply's getPDFReturn element is
        ''' decoded from base64 into a byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getPDF(ByVal username As String, ByVal password As String, ByVal query As String, ByVal param As String) As <System.Xml.Serialization.XmlElementAttribute("getPDFReturn", DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getPDF", New Object() {username, password, query, param})
            ' The decoded bytes are returned as received, with no check on their content or
            ' length.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getPDFAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal param As String)
            Me.getPDFAsync(username, password, query, param, Nothing)
        End Sub
        
        Public Overloads Sub getPDFAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal param As String, ByVal userState As Object)
            If (Me.getPDFOperationCompleted Is Nothing) Then
                Me.getPDFOperationCompleted = AddressOf Me.OngetPDFOperationCompleted
            End If
            Me.InvokeAsync("getPDF", New Object() {username, password, query, param}, Me.getPDFOperationCompleted, userState)
        End Sub
        
        Private Sub OngetPDFOperationCompleted(ByVal arg As Object)
            If (Not (Me.getPDFCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getPDFCompleted(Me, New getPDFCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' modifyFile sends nine parameters. The file bytes are encoded as base64 text inside the
        ''' request body, so the request grows to about four thirds of the file size: a 3,000-byte
        ''' file becomes 4,000 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function modifyFile(ByVal username As String, ByVal password As String, ByVal query As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String, <System.Xml.Serialization.XmlElementAttribute("fieldValues")> ByVal fieldValues() As String, ByVal archiveName As String, ByVal archiveField As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal file() As Byte) As <System.Xml.Serialization.XmlElementAttribute("modifyFileReturn")> Boolean
            ' The positions of archiveName, archiveField, fileName and file must stay in this
            ' order to match the method signature Invoke reflects on.
            Dim results() As Object = Me.Invoke("modifyFile", New Object() {username, password, query, fieldNames, fieldValues, archiveName, archiveField, fileName, file})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub modifyFileAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal fieldValues() As String, ByVal archiveName As String, ByVal archiveField As String, ByVal fileName As String, ByVal file() As Byte)
            Me.modifyFileAsync(username, password, query, fieldNames, fieldValues, archiveName, archiveField, fileName, file, Nothing)
        End Sub
        
        Public Overloads Sub modifyFileAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal fieldValues() As String, ByVal archiveName As String, ByVal archiveField As String, ByVal fileName As String, ByVal file() As Byte, ByVal userState As Object)
            If (Me.modifyFileOperationCompleted Is Nothing) Then
                Me.modifyFileOperationCompleted = AddressOf Me.OnmodifyFileOperationCompleted
            End If
            Me.InvokeAsync("modifyFile", New Object() {username, password, query, fieldNames, fieldValues, archiveName, archiveField, fileName, file}, Me.modifyFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnmodifyFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.modifyFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent modifyFileCompleted(Me, New modifyFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' addNewFile is the file-carrying form of addNew: there is no query, and the same archive
        ''' and file parameters as modifyFile follow the field arrays.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function addNewFile(ByVal username As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String, <System.Xml.Serialization.XmlElementAttribute("fieldValues")> ByVal fieldValues() As String, ByVal archiveName As String, ByVal archiveField As String, ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal file() As Byte) As <System.Xml.Serialization.XmlElementAttribute("addNewFileReturn")> Boolean
            ' This array has eight elements, one fewer than modifyFile because there is no query.
            ' Keep it aligned with the parameter list.
            Dim results() As Object = Me.Invoke("addNewFile", New Object() {username, password, fieldNames, fieldValues, archiveName, archiveField, fileName, file})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub addNewFileAsync(ByVal username As String, ByVal password As String, ByVal fieldNames() As String, ByVal fieldValues() As String, ByVal archiveName As String, ByVal archiveField As String, ByVal fileName As String, ByVal file() As Byte)
            Me.addNewFileAsync(username, password, fieldNames, fieldValues, archiveName, archiveField, fileName, file, Nothing)
        End Sub
        
        Public Overloads Sub addNewFileAsync(ByVal username As String, ByVal password As String, ByVal fieldNames() As String, ByVal fieldValues() As String, ByVal archiveName As String, ByVal archiveField As String, ByVal fileName As String, ByVal file() As Byte, ByVal userState As Object)
            If (Me.addNewFileOperationCompleted Is Nothing) Then
                Me.addNewFileOperationCompleted = AddressOf Me.OnaddNewFileOperationCompleted
            End If
            Me.InvokeAsync("addNewFile", New Object() {username, password, fieldNames, fieldValues, archiveName, archiveField, fileName, file}, Me.addNewFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnaddNewFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.addNewFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent addNewFileCompleted(Me, New addNewFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same signature and paging integers as getQueryResult, but it goes to the
        ''' getJDBCQueryResult operation and reads getJDBCQueryResultReturn elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getJDBCQueryResult(ByVal username As String, ByVal password As String, ByVal query As String, <System.Xml.Serialization.XmlElementAttribute("fieldNames")> ByVal fieldNames() As String, ByVal startIndex As Integer, ByVal endIndex As Integer) As <System.Xml.Serialization.XmlElementAttribute("getJDBCQueryResultReturn")> String()
            Dim results() As Object = Me.Invoke("getJDBCQueryResult", New Object() {username, password, query, fieldNames, startIndex, endIndex})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub getJDBCQueryResultAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal startIndex As Integer, ByVal endIndex As Integer)
            Me.getJDBCQueryResultAsync(username, password, query, fieldNames, startIndex, endIndex, Nothing)
        End Sub
        
        Public Overloads Sub getJDBCQueryResultAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal fieldNames() As String, ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal userState As Object)
            If (Me.getJDBCQueryResultOperationCompleted Is Nothing) Then
                Me.getJDBCQueryResultOperationCompleted = AddressOf Me.OngetJDBCQueryResultOperationCompleted
            End If
            Me.InvokeAsync("getJDBCQueryResult", New Object() {username, password, query, fieldNames, startIndex, endIndex}, Me.getJDBCQueryResultOperationCompleted, userState)
        End Sub
        
        Private Sub OngetJDBCQueryResultOperationCompleted(ByVal arg As Object)
            If (Not (Me.getJDBCQueryResultCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getJDBCQueryResultCompleted(Me, New getJDBCQueryResultCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' text is marked as an XML element, so each string in the array becomes its own repeated
        ''' text element in the request. subject and sendToUserId are single string elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://services.webclient.doris.qualelio.com", ResponseNamespace:="http://services.webclient.doris.qualelio.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function emailSendDocumentLink(ByVal username As String, ByVal password As String, ByVal query As String, ByVal sendToUserId As String, ByVal subject As String, <System.Xml.Serialization.XmlElementAttribute("text")> ByVal text() As String) As <System.Xml.Serialization.XmlElementAttribute("emailSendDocumentLinkReturn")> Boolean
            ' The six-element array matches the parameter order. The Boolean result comes from
            ' element 0 as with the other write operations.
            Dim results() As Object = Me.Invoke("emailSendDocumentLink", New Object() {username, password, query, sendToUserId, subject, text})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub emailSendDocumentLinkAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal sendToUserId As String, ByVal subject As String, ByVal text() As String)
            Me.emailSendDocumentLinkAsync(username, password, query, sendToUserId, subject, text, Nothing)
        End Sub
        
        Public Overloads Sub emailSendDocumentLinkAsync(ByVal username As String, ByVal password As String, ByVal query As String, ByVal sendToUserId As String, ByVal subject As String, ByVal text() As String, ByVal userState As Object)
            If (Me.emailSendDocumentLinkOperationCompleted Is Nothing) Then
                Me.emailSendDocumentLinkOperationCompleted = AddressOf Me.OnemailSendDocumentLinkOperationCompleted
            End If
            Me.InvokeAsync("emailSendDocumentLink", New Object() {username, password, query, sendToUserId, subject, text}, Me.emailSendDocumentLinkOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handlers are only invoked for calls started through the Async overloads. The
        ''' blocking methods return their result directly and never raise these events.
        ''' </summary>
        Private Sub OnemailSendDocumentLinkOperationCompleted(ByVal arg As Object)
            If (Not (Me.emailSendDocumentLinkCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent emailSendDocumentLinkCompleted(Me, New emailSendDocumentLinkCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending asynchronous call that was started with the same userState object. The
        ''' matching Completed event is then raised with Cancelled set, if a handler is attached.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL counts as not local, so no Uri is built for it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws for a string that is not an absolute URI, so such a value
            ' reaching the Url setter or the constructor raises an exception here.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' When no port is written, Uri.Port gives the scheme's default port, 80 for http or
            ' 443 for https. Both are below 1024, so a localhost URL without a port is treated as
            ' not local.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Any other host, or a localhost port below 1024, counts as not local, so the Url
            ' setter and constructor leave default credentials off.
            Return false
        End Function
    End Class
    
End Namespace
