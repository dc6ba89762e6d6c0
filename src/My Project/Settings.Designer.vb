Option Strict On
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8091/ws_samm.asmx")>
        Public ReadOnly Property sellario_ws_samm_validacion() As String
            Get
                Return CType(Me("sellario_ws_samm_validacion"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8092/servicios/cli/info_sammWeb.asmx")>
        Public ReadOnly Property sellario_WebServices_info_sammWeb() As String
            Get
                Return CType(Me("sellario_WebServices_info_sammWeb"), String)
            End Get
        End Property
    End Class

    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.sellario.My.MySettings
            Get
                Return Global.sellario.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
