' Gives WPF code typed access to the running application object and the default settings instance,
' and hides the module name from callers.
Namespace My
    ''' <summary>
    ''' My.Application and My.Settings of the VB WPF template.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        Friend ReadOnly Property Application() As Global.Application
            Get
                ' Returns Nothing when no WPF application is running, and throws
                ' InvalidCastException if the current application is not the project's Application
                ' class.
                Return CType(Global.System.Windows.Application.Current, Global.Application)
            End Get
        End Property

        Friend ReadOnly Property Settings() As MySettings
            Get
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
