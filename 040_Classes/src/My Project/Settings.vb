' My.Settings of the Word add-in PelbeRel: the user settings its code reads (the part came without its settings file).
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' A single shared instance, wrapped by Synchronized so that access to its values from
        ''' several threads is serialized.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' User-scoped: the value is read from the user's settings, and the DefaultSettingValue
        ''' applies until a value has been saved; a value that is set persists only once Save is
        ''' called on this instance.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property UpgradeNewRelease() As Boolean
            Get
                ' The key string must match the property name, because the indexer throws
                ' SettingsPropertyNotFoundException for any other name; the returned Object is
                ' cast to the declared type.
                Return CType(Me("UpgradeNewRelease"), Boolean)
            End Get
            Set(value As Boolean)
                Me("UpgradeNewRelease") = value
            End Set
        End Property

        ''' <summary>
        ''' Empty string by default, so a reader sees an empty path until one has been stored.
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

        ''' <summary>
        ''' Starts at 0 until a user number has been stored.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Letzte_BenutzerNr() As Integer
            Get
                Return CType(Me("Letzte_BenutzerNr"), Integer)
            End Get
            Set(value As Integer)
                Me("Letzte_BenutzerNr") = value
            End Set
        End Property

        ''' <summary>
        ''' Starts at 0, like Letzte_BenutzerNr, until a company number has been stored.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property Letzte_FirmenNr() As Integer
            Get
                Return CType(Me("Letzte_FirmenNr"), Integer)
            End Get
            Set(value As Integer)
                Me("Letzte_FirmenNr") = value
            End Set
        End Property

        ''' <summary>
        ''' This option and the following Insert options all default to False, so each stays off for
        ''' a user until it is set and saved.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property AskForAddressOptions() As Boolean
            Get
                Return CType(Me("AskForAddressOptions"), Boolean)
            End Get
            Set(value As Boolean)
                Me("AskForAddressOptions") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property InsertPhoneDataField() As Boolean
            Get
                Return CType(Me("InsertPhoneDataField"), Boolean)
            End Get
            Set(value As Boolean)
                Me("InsertPhoneDataField") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property InsertFaxDataField() As Boolean
            Get
                Return CType(Me("InsertFaxDataField"), Boolean)
            End Get
            Set(value As Boolean)
                Me("InsertFaxDataField") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property InsertImageNotes() As Boolean
            Get
                Return CType(Me("InsertImageNotes"), Boolean)
            End Get
            Set(value As Boolean)
                Me("InsertImageNotes") = value
            End Set
        End Property

        ''' <summary>
        ''' The last of the user settings; like the others, it uses the same key string in its
        ''' getter and its setter.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property InsertLinebreaks() As Boolean
            Get
                Return CType(Me("InsertLinebreaks"), Boolean)
            End Get
            Set(value As Boolean)
                Me("InsertLinebreaks") = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' HideModuleName lets code write My.Settings instead of naming this module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        ''' <summary>
        ''' Returns the same shared Default instance on every access, so all callers see one set of
        ''' values.
        ''' </summary>
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property

    End Module

End Namespace
