' The program's user settings (My.Settings): whether the usage hint is shown at the start (MainWindow_Loaded).
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single instance so that setting access is serialized across
        ''' threads; Default always hands out this same object.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property BedienHinweisAnzeigen() As Boolean
            Get
                ' The value is read by name through the settings base. Until the user saves
                ' another value, the DefaultSettingValue "True" applies, stored per user.
                Return CType(Me("BedienHinweisAnzeigen"), Boolean)
            End Get
            Set
                Me("BedienHinweisAnzeigen") = Value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        ''' <summary>
        ''' Lets code write My.Settings.BedienHinweisAnzeigen instead of going through
        ''' My.MySettings.Default.
        ''' </summary>
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
