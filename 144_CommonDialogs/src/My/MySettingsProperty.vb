' Makes the project's settings reachable as My.Settings through a hidden module whose read-only
' property returns the shared MySettings.Default instance.
Option Strict On
Option Explicit On
Option Infer Off


Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Common.Dialogs.My.MySettings
            Get
                ' No instance is created here; each read passes on whatever MySettings.Default
                ' returns.
                Return Global.Common.Dialogs.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
