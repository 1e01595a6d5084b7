Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The Infoboard's user settings (display profile, tile sizes and spacing, colour, next-day time), saved by My.Settings.Save.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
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
         Global.System.Configuration.DefaultSettingValueAttribute("300")>
        Public Property ProjektWidth() As Double
            Get
                Return CType(Me("ProjektWidth"), Double)
            End Get
            Set(ByVal value As Double)
                Me("ProjektWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("200")>
        Public Property ProjektHeightProfil1() As Double
            Get
                Return CType(Me("ProjektHeightProfil1"), Double)
            End Get
            Set(ByVal value As Double)
                Me("ProjektHeightProfil1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("150")>
        Public Property ProjektHeightProfil2() As Double
            Get
                Return CType(Me("ProjektHeightProfil2"), Double)
            End Get
            Set(ByVal value As Double)
                Me("ProjektHeightProfil2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("100")>
        Public Property ProjektHeightProfil3() As Double
            Get
                Return CType(Me("ProjektHeightProfil3"), Double)
            End Get
            Set(ByVal value As Double)
                Me("ProjektHeightProfil3") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("5")>
        Public Property ProjektSpacing() As Double
            Get
                Return CType(Me("ProjektSpacing"), Double)
            End Get
            Set(ByVal value As Double)
                Me("ProjektSpacing") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("1")>
        Public Property ProfilSelected() As Integer
            Get
                Return CType(Me("ProfilSelected"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ProfilSelected") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property Standardprojekte() As Boolean
            Get
                Return CType(Me("Standardprojekte"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Standardprojekte") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("0")>
        Public Property AdresseAnzeigen() As Integer
            Get
                Return CType(Me("AdresseAnzeigen"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("AdresseAnzeigen") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("True")>
        Public Property BauleiterAnzeigen() As Boolean
            Get
                Return CType(Me("BauleiterAnzeigen"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("BauleiterAnzeigen") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute()>
        Public Property Background() As String
            Get
                Return CType(Me("Background"), String)
            End Get
            Set(ByVal value As String)
                Me("Background") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("00:00")>
        Public Property NextDayCallTime() As String
            Get
                Return CType(Me("NextDayCallTime"), String)
            End Get
            Set(ByVal value As String)
                Me("NextDayCallTime") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
