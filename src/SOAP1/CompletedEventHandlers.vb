Option Strict Off
Option Explicit On

Namespace SOAP1

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub addNewCompletedEventHandler(ByVal sender As Object, ByVal e As addNewCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub addNewFileCompletedEventHandler(ByVal sender As Object, ByVal e As addNewFileCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub emailSendDocumentLinkCompletedEventHandler(ByVal sender As Object, ByVal e As emailSendDocumentLinkCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub getDocumentCompletedEventHandler(ByVal sender As Object, ByVal e As getDocumentCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub getDokumentCompletedEventHandler(ByVal sender As Object, ByVal e As getDokumentCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub getFileCompletedEventHandler(ByVal sender As Object, ByVal e As getFileCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub getJDBCQueryResultCompletedEventHandler(ByVal sender As Object, ByVal e As getJDBCQueryResultCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub getPDFCompletedEventHandler(ByVal sender As Object, ByVal e As getPDFCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub getQueryResultCompletedEventHandler(ByVal sender As Object, ByVal e As getQueryResultCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub modifyCompletedEventHandler(ByVal sender As Object, ByVal e As modifyCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub modifyFileCompletedEventHandler(ByVal sender As Object, ByVal e As modifyFileCompletedEventArgs)
End Namespace
