#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        Friend ReadOnly Property Application() As Global.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.Application)
            End Get
        End Property
    End Module
End Namespace

#End If
