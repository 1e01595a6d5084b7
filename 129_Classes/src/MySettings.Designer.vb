Option Strict On
Option Explicit On

<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
	Inherits Global.System.Configuration.ApplicationSettingsBase
	
	Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
	
	Public Shared ReadOnly Property [Default]() As MySettings
		Get
			Return defaultInstance
		End Get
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

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property MainWindow_Window() As String
        Get
            Return CType(Me("MainWindow_Window"), String)
        End Get
        Set
            Me("MainWindow_Window") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property MainWindow_grdMap() As String
        Get
            Return CType(Me("MainWindow_grdMap"), String)
        End Get
        Set
            Me("MainWindow_grdMap") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property MainWindow_radgrdLinien() As String
        Get
            Return CType(Me("MainWindow_radgrdLinien"), String)
        End Get
        Set
            Me("MainWindow_radgrdLinien") = value
        End Set
    End Property
End Class
