Option Strict On
Option Explicit On


Namespace My
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get

            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("BL")>
    Public Property ProjektColHeader1() As String
        Get
            Return CType(Me("ProjektColHeader1"), String)
        End Get
        Set(ByVal value As String)
            Me("ProjektColHeader1") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("TL")>
    Public Property ProjektColHeader2() As String
        Get
            Return CType(Me("ProjektColHeader2"), String)
        End Get
        Set(ByVal value As String)
            Me("ProjektColHeader2") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("True")>
    Public Property ProjektColHeader1Visible() As Boolean
        Get
            Return CType(Me("ProjektColHeader1Visible"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ProjektColHeader1Visible") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("True")>
    Public Property ProjektColHeader2Visible() As Boolean
        Get
            Return CType(Me("ProjektColHeader2Visible"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ProjektColHeader2Visible") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("#FFD3D3D3")>
    Public Property ProjektBLColor() As System.Windows.Media.SolidColorBrush
        Get
            Return CType(Me("ProjektBLColor"), System.Windows.Media.SolidColorBrush)
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            Me("ProjektBLColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("#FFD3D3D3")>
    Public Property ProjektTLColor() As System.Windows.Media.SolidColorBrush
        Get
            Return CType(Me("ProjektTLColor"), System.Windows.Media.SolidColorBrush)
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            Me("ProjektTLColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("#FFD3D3D3")>
    Public Property ProjektVMNMColor() As System.Windows.Media.SolidColorBrush
        Get
            Return CType(Me("ProjektVMNMColor"), System.Windows.Media.SolidColorBrush)
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            Me("ProjektVMNMColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("#FF87CEFA")>
    Public Property ProjektÜbersichtProjektColor() As System.Windows.Media.SolidColorBrush
        Get
            Return CType(Me("ProjektÜbersichtProjektColor"), System.Windows.Media.SolidColorBrush)
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            Me("ProjektÜbersichtProjektColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("#FFFFFFFF")>
    Public Property MitarbeiterplanungProjektColor() As System.Windows.Media.SolidColorBrush
        Get
            Return CType(Me("MitarbeiterplanungProjektColor"), System.Windows.Media.SolidColorBrush)
        End Get
        Set(ByVal value As System.Windows.Media.SolidColorBrush)
            Me("MitarbeiterplanungProjektColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("300")>
    Public Property ProjektHeightDetail() As Integer
        Get
            Return CType(Me("ProjektHeightDetail"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ProjektHeightDetail") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("375")>
    Public Property ProjektWidthDetail() As Integer
        Get
            Return CType(Me("ProjektWidthDetail"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ProjektWidthDetail") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property Sommer_AZ() As String
        Get
            Return CType(Me("Sommer_AZ"), String)
        End Get
        Set(ByVal value As String)
            Me("Sommer_AZ") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property Winter_AZ() As String
        Get
            Return CType(Me("Winter_AZ"), String)
        End Get
        Set(ByVal value As String)
            Me("Winter_AZ") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property Sommer_LA() As String
        Get
            Return CType(Me("Sommer_LA"), String)
        End Get
        Set(ByVal value As String)
            Me("Sommer_LA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property Winter_LA() As String
        Get
            Return CType(Me("Winter_LA"), String)
        End Get
        Set(ByVal value As String)
            Me("Winter_LA") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("0")>
    Public Property VorbelegungAktuell() As Integer
        Get
            Return CType(Me("VorbelegungAktuell"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("VorbelegungAktuell") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property BauleiterPersNrLastSession() As String
        Get
            Return CType(Me("BauleiterPersNrLastSession"), String)
        End Get
        Set(ByVal value As String)
            Me("BauleiterPersNrLastSession") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("0")>
    Public Property PlanungAnsicht() As Integer
        Get
            Return CType(Me("PlanungAnsicht"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("PlanungAnsicht") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("300")>
    Public Property ProjektHeightKomfort() As Integer
        Get
            Return CType(Me("ProjektHeightKomfort"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ProjektHeightKomfort") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("375")>
    Public Property ProjektWidthKomfort() As Integer
        Get
            Return CType(Me("ProjektWidthKomfort"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ProjektWidthKomfort") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("True")>
    Public Property NotizenAnzeigen() As Boolean
        Get
            Return CType(Me("NotizenAnzeigen"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("NotizenAnzeigen") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("True")>
    Public Property UpgradeNewRelease() As Boolean
        Get
            Return CType(Me("UpgradeNewRelease"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("UpgradeNewRelease") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property ucDruckAuswahl_SelectedReportFiles() As String
        Get
            Return CType(Me("ucDruckAuswahl_SelectedReportFiles"), String)
        End Get
        Set(ByVal value As String)
            Me("ucDruckAuswahl_SelectedReportFiles") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property MitarbeiterJahresübersicht_SelectedReportFiles() As String
        Get
            Return CType(Me("MitarbeiterJahresübersicht_SelectedReportFiles"), String)
        End Get
        Set(ByVal value As String)
            Me("MitarbeiterJahresübersicht_SelectedReportFiles") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property SamstagArbeitstag() As Boolean
        Get
            Return CType(Me("SamstagArbeitstag"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SamstagArbeitstag") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property ArbeitFeiertagZulassen() As Boolean
        Get
            Return CType(Me("ArbeitFeiertagZulassen"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ArbeitFeiertagZulassen") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("2000-04-01")>
    Public Property SommerZeitVon() As Date
        Get
            Return CType(Me("SommerZeitVon"), Date)
        End Get
        Set(ByVal value As Date)
            Me("SommerZeitVon") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("2000-10-31")>
    Public Property SommerZeitBis() As Date
        Get
            Return CType(Me("SommerZeitBis"), Date)
        End Get
        Set(ByVal value As Date)
            Me("SommerZeitBis") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("False")>
    Public Property TabControlTagesplanungMehrzeilig() As Boolean
        Get
            Return CType(Me("TabControlTagesplanungMehrzeilig"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("TabControlTagesplanungMehrzeilig") = value
        End Set
    End Property
End Class
End Namespace
