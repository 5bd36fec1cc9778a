Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8080/DoRIS/services/SOAP1")> _
        Public ReadOnly Property DoRISOfficeAddIn_localhost1_SOAP1Service() As String
            Get
                Return CType(Me("DoRISOfficeAddIn_localhost1_SOAP1Service"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8080/DoRIS/services/PlugIn")> _
        Public ReadOnly Property DoRISOfficeAddIn_localhost_PlugInService() As String
            Get
                Return CType(Me("DoRISOfficeAddIn_localhost_PlugInService"), String)
            End Get
        End Property
    End Class
End Namespace
