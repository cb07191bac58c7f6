' My.Settings: the user settings of Settings.settings (the last port, the stats option and the
' last folders used); the program saves them itself when it exits.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Serial_Port() As String
            Get
                Return CType(Me("Serial_Port"), String)
            End Get
            Set(ByVal value As String)
                Me("Serial_Port") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property Enable_Stats() As Boolean
            Get
                Return CType(Me("Enable_Stats"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Enable_Stats") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property dmp_dir() As String
            Get
                Return CType(Me("dmp_dir"), String)
            End Get
            Set(ByVal value As String)
                Me("dmp_dir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property firmware_dir() As String
            Get
                Return CType(Me("firmware_dir"), String)
            End Get
            Set(ByVal value As String)
                Me("firmware_dir") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.QuaveVik_Setup.My.MySettings
            Get
                Return Global.QuaveVik_Setup.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
