' My.Settings: the user settings of My Project/Settings.settings, saved per user by
' ApplicationSettingsBase. MainWindow reads them; SettingsWindow edits them.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property NewSetting As Boolean
            Get
                Return CType(Me("NewSetting"), Boolean)
            End Get
            Set
                Me("NewSetting") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property StartupMaxWindow As Boolean
            Get
                Return CType(Me("StartupMaxWindow"), Boolean)
            End Get
            Set
                Me("StartupMaxWindow") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property StartupSettingWindow As Boolean
            Get
                Return CType(Me("StartupSettingWindow"), Boolean)
            End Get
            Set
                Me("StartupSettingWindow") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property pj_addr1 As String
            Get
                Return CType(Me("pj_addr1"), String)
            End Get
            Set
                Me("pj_addr1") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property pj_addr2 As String
            Get
                Return CType(Me("pj_addr2"), String)
            End Get
            Set
                Me("pj_addr2") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property pj_addr3 As String
            Get
                Return CType(Me("pj_addr3"), String)
            End Get
            Set
                Me("pj_addr3") = Value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property pj_addr4 As String
            Get
                Return CType(Me("pj_addr4"), String)
            End Get
            Set
                Me("pj_addr4") = Value
            End Set
        End Property

    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings As Global.BELDELIX.My.MySettings
            Get
                Return Global.BELDELIX.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
