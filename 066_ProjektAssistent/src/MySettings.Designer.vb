Option Strict On
Option Explicit On


Namespace My

<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("235")> _
    Public Property MainWindow_grdMain_ExpandedPrjPosWidth() As Double
        Get
            Return CType(Me("MainWindow_grdMain_ExpandedPrjPosWidth"), Double)
        End Get
        Set(ByVal value As Double)
            Me("MainWindow_grdMain_ExpandedPrjPosWidth") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_Window() As String
        Get
            Return CType(Me("MainWindow_Window"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_Window") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_grdMain() As String
        Get
            Return CType(Me("MainWindow_grdMain"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_grdMain") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_grdArtikel() As String
        Get
            Return CType(Me("MainWindow_grdArtikel"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_grdArtikel") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_grdLeistungen() As String
        Get
            Return CType(Me("MainWindow_grdLeistungen"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_grdLeistungen") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_ucLeistungen_radgrdLeistungen() As String
        Get
            Return CType(Me("MainWindow_ucLeistungen_radgrdLeistungen"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_ucLeistungen_radgrdLeistungen") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_ucArtikel_radgrdArtikel() As String
        Get
            Return CType(Me("MainWindow_ucArtikel_radgrdArtikel"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_ucArtikel_radgrdArtikel") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_ucTitel_radgrdTitel() As String
        Get
            Return CType(Me("MainWindow_ucTitel_radgrdTitel"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_ucTitel_radgrdTitel") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_ucAlleProjektPos_radgrdProjektPos() As String
        Get
            Return CType(Me("MainWindow_ucAlleProjektPos_radgrdProjektPos"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_ucAlleProjektPos_radgrdProjektPos") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindow_ucNeueProjektPos_radgrdProjektPos() As String
        Get
            Return CType(Me("MainWindow_ucNeueProjektPos_radgrdProjektPos"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindow_ucNeueProjektPos_radgrdProjektPos") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property MainWindow_radexpLeistDetails() As Boolean
        Get
            Return CType(Me("MainWindow_radexpLeistDetails"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("MainWindow_radexpLeistDetails") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property MainWindow_radexpArtikelDetails() As Boolean
        Get
            Return CType(Me("MainWindow_radexpArtikelDetails"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("MainWindow_radexpArtikelDetails") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property MainWindow_radexpProjektPos() As Boolean
        Get
            Return CType(Me("MainWindow_radexpProjektPos"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("MainWindow_radexpProjektPos") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property MainWindow_grdLeistungen_ExpandedDetailsHeight() As Double
        Get
            Return CType(Me("MainWindow_grdLeistungen_ExpandedDetailsHeight"), Double)
        End Get
        Set(ByVal value As Double)
            Me("MainWindow_grdLeistungen_ExpandedDetailsHeight") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("100")> _
    Public Property MainWindow_grdArtikel_ExpandedDetailsHeight() As Double
        Get
            Return CType(Me("MainWindow_grdArtikel_ExpandedDetailsHeight"), Double)
        End Get
        Set(ByVal value As Double)
            Me("MainWindow_grdArtikel_ExpandedDetailsHeight") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property UpgradeNewRelease() As Boolean
        Get
            Return CType(Me("UpgradeNewRelease"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("UpgradeNewRelease") = value
        End Set
    End Property
End Class

<Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
Friend Module MySettingsProperty
    Friend ReadOnly Property Settings() As Global.ProjektAssistent.My.MySettings
        Get
            Return Global.ProjektAssistent.My.MySettings.Default
        End Get
    End Property
End Module
End Namespace
