' My.Settings of the VelveRex project: the address of the error-log web service (web reference AlreRenErrorLog),
' read from web.config's applicationSettings section VelveRex.My.MySettings.
Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public ReadOnly Property VelveRex_AlreRenErrorLog_wsErrorLog() As String
            Get
                Return CType(Me("VelveRex_AlreRenErrorLog_wsErrorLog"), String)
            End Get
        End Property
    End Class
End Namespace
