Namespace IxtaRex
    ''' <summary>
    ''' My.Application.Info of a VB WPF program (the VB template's addition to the application class).
    ''' </summary>
    Partial Public Class Application
        Friend ReadOnly Property Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
            Get
                Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
            End Get
        End Property
    End Class
End Namespace
