Option Strict Off
Option Explicit On

Namespace PlugIn

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5483")>  _
    Public Delegate Sub uploadFileCompletedEventHandler(ByVal sender As Object, ByVal e As uploadFileCompletedEventArgs)
End Namespace
