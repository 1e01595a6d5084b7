Namespace My
    ''' <summary>
    ''' My.Application of the WPF launcher (MyType Custom): the running Application.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        Friend ReadOnly Property Application() As Global.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.Application)
            End Get
        End Property
    End Module
End Namespace

''' <summary>
''' My.Application.Info: the assembly information of the launcher.
''' </summary>
Partial Class Application
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
