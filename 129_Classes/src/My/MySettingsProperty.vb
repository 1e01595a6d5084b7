Option Strict On
Option Explicit On

' My.Settings: the program's user settings (MySettings.Designer.vb), as Application_Startup reads them.
Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>
        Friend ReadOnly Property Settings() As Global.MySettings
            Get
                Return Global.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
