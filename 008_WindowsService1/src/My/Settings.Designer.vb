Option Strict On
Option Explicit On


Namespace My

    ''' <summary>
    ''' The service's application settings (app.config, section applicationSettings): the address
    ''' of the helpdesk SystemService that the SysService proxy calls.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8002/BelroLorServices.asmx")>  _
        Public ReadOnly Property ObnoTia_SysService_SystemService() As String
            Get
                Return CType(Me("ObnoTia_SysService_SystemService"),String)
            End Get
        End Property
    End Class
End Namespace
