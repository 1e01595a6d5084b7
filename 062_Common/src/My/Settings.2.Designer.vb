Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "Funktion zum automatischen Speichern von My.Settings"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property Ansicht() As Integer
            Get
                Return CType(Me("Ansicht"),Integer)
            End Get
            Set
                Me("Ansicht") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor1() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor1"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor2() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor2"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor3() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor3"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor4() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor4"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor5() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor5"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor5") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor6() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor6"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor6") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor7() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor7"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor7") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor8() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor8"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor8") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor9() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor9"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor9") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF9ACCFF")>  _
        Public Property BauphaseColor10() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseColor10"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseColor10") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FFFF9B98")>  _
        Public Property ReparaturColor() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("ReparaturColor"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("ReparaturColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF396BA7")>  _
        Public Property GeräteColor() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("GeräteColor"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("GeräteColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF00B0F0")>  _
        Public Property BauphaseAbgeschlossenColor() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseAbgeschlossenColor"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseAbgeschlossenColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FFF5DEB3")>  _
        Public Property BauphaseProjektkalenderColor() As Global.System.Windows.Media.Color
            Get
                Return CType(Me("BauphaseProjektkalenderColor"),Global.System.Windows.Media.Color)
            End Get
            Set
                Me("BauphaseProjektkalenderColor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FF008000")>  _
        Public Property AuslastungColor1() As Global.System.Windows.Media.SolidColorBrush
            Get
                Return CType(Me("AuslastungColor1"),Global.System.Windows.Media.SolidColorBrush)
            End Get
            Set
                Me("AuslastungColor1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FFFFA500")>  _
        Public Property AuslastungColor2() As Global.System.Windows.Media.SolidColorBrush
            Get
                Return CType(Me("AuslastungColor2"),Global.System.Windows.Media.SolidColorBrush)
            End Get
            Set
                Me("AuslastungColor2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FFFF0000")>  _
        Public Property AuslastungColor3() As Global.System.Windows.Media.SolidColorBrush
            Get
                Return CType(Me("AuslastungColor3"),Global.System.Windows.Media.SolidColorBrush)
            End Get
            Set
                Me("AuslastungColor3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property GeräteAnzeigen() As Boolean
            Get
                Return CType(Me("GeräteAnzeigen"),Boolean)
            End Get
            Set
                Me("GeräteAnzeigen") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property FahrzeugeAnzeigen() As Boolean
            Get
                Return CType(Me("FahrzeugeAnzeigen"),Boolean)
            End Get
            Set
                Me("FahrzeugeAnzeigen") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
        Public Property VisibleWeeksDefault() As Integer
            Get
                Return CType(Me("VisibleWeeksDefault"),Integer)
            End Get
            Set
                Me("VisibleWeeksDefault") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public Property VisibleWeeksInfoboard() As Integer
            Get
                Return CType(Me("VisibleWeeksInfoboard"),Integer)
            End Get
            Set
                Me("VisibleWeeksInfoboard") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UpgradeNewRelease() As Boolean
            Get
                Return CType(Me("UpgradeNewRelease"),Boolean)
            End Get
            Set
                Me("UpgradeNewRelease") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AnsichtKolonnenplanungSuchbegriff() As Boolean
            Get
                Return CType(Me("AnsichtKolonnenplanungSuchbegriff"),Boolean)
            End Get
            Set
                Me("AnsichtKolonnenplanungSuchbegriff") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AnsichtStandardKolonne() As Boolean
            Get
                Return CType(Me("AnsichtStandardKolonne"),Boolean)
            End Get
            Set
                Me("AnsichtStandardKolonne") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.My.MySettings
            Get
                Return Global.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
