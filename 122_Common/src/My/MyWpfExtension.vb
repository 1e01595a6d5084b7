Namespace My
    ''' <summary>
    ''' The My members of a WPF program that the code uses: the running application and the host computer.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        Private ReadOnly s_Computer As New Global.Microsoft.VisualBasic.Devices.Computer()

        Friend ReadOnly Property Application() As Application
            Get
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer
            End Get
        End Property
    End Module
End Namespace
