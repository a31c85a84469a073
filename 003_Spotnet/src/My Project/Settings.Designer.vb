Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property ShowAdult() As Boolean
            Get
                Return CType(Me("ShowAdult"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowAdult") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property SignServer() As String
            Get
                Return CType(Me("SignServer"), String)
            End Get
            Set(ByVal value As String)
                Me("SignServer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property LatestVersion() As Single
            Get
                Return CType(Me("LatestVersion"), Single)
            End Get
            Set(ByVal value As Single)
                Me("LatestVersion") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Spotnet.My.MySettings
            Get
                Return Global.Spotnet.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
