Namespace My
    ''' <summary>
    ''' The user settings: folders, company and category, the upgrade flag and the windows' view states.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property UpgradeNewRelease() As Boolean
            Get
                Return CType(Me("UpgradeNewRelease"), Boolean)
            End Get
            Set
                Me("UpgradeNewRelease") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property VelvelorDir() As String
            Get
                Return CType(Me("VelvelorDir"), String)
            End Get
            Set
                Me("VelvelorDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property DocumentsDir() As String
            Get
                Return CType(Me("DocumentsDir"), String)
            End Get
            Set
                Me("DocumentsDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ScanDir() As String
            Get
                Return CType(Me("ScanDir"), String)
            End Get
            Set
                Me("ScanDir") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property FirmenNr() As Integer
            Get
                Return CType(Me("FirmenNr"), Integer)
            End Get
            Set
                Me("FirmenNr") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property ArchivKategorie() As String
            Get
                Return CType(Me("ArchivKategorie"), String)
            End Get
            Set
                Me("ArchivKategorie") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MainWindow_Window() As String
            Get
                Return CType(Me("MainWindow_Window"), String)
            End Get
            Set
                Me("MainWindow_Window") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property MainWindow_radgrdDokumente() As String
            Get
                Return CType(Me("MainWindow_radgrdDokumente"), String)
            End Get
            Set
                Me("MainWindow_radgrdDokumente") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public Property Einstellungen_Window() As String
            Get
                Return CType(Me("Einstellungen_Window"), String)
            End Get
            Set
                Me("Einstellungen_Window") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
