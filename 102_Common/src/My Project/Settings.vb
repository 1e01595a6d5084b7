' My.Settings of the OneNote add-in RenneTia: the user settings its code reads (the part came without its settings file).
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single instance so that access from several threads is
        ''' serialised; Default and My.Settings both return this instance.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' In a new user settings file this starts as True and stays True until code stores False.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property UpgradeNewRelease() As Boolean
            Get
                Return CType(Me("UpgradeNewRelease"), Boolean)
            End Get
            Set(value As Boolean)
                Me("UpgradeNewRelease") = value
            End Set
        End Property

        ''' <summary>
        ''' Empty until set; as a user-scoped setting, it is stored per user and persists only after
        ''' Save.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property VelvelorPfadServer() As String
            Get
                Return CType(Me("VelvelorPfadServer"), String)
            End Get
            Set(value As String)
                Me("VelvelorPfadServer") = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings instead of naming MySettingsProperty.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property

    End Module

End Namespace
