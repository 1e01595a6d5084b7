' Loads this window's XAML markup into the instance once, and builds handler delegates bound to it
' by method name.
Namespace Windows
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements Common.VB.Interfaces.IViewStateManagerClient
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Set before loading, so later InitializeComponent calls return early without applying the
    ''' markup again.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/IxtaRex;component/mainwindow.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        ' Throws if this window has no instance method named by handler that matches delegateType.
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
End Namespace
