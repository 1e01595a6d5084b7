'''<summary>
'''Kolonnen
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Kolonnen
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    '''<summary>
    '''LayoutRoot-Name
    '''</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid

    '''<summary>
    '''radcboKolonnen-Name
    '''</summary>
    Friend WithEvents radcboKolonnen As Global.Telerik.Windows.Controls.RadComboBox

    '''<summary>
    '''radbtnKolonneAdd-Name
    '''</summary>
    Friend WithEvents radbtnKolonneAdd As Global.Telerik.Windows.Controls.RadButton

    '''<summary>
    '''radbtnKolonneDelete-Name
    '''</summary>
    Friend WithEvents radbtnKolonneDelete As Global.Telerik.Windows.Controls.RadButton

    '''<summary>
    '''radgrdKolonneMitarbeiter-Name
    '''</summary>
    Friend WithEvents radgrdKolonneMitarbeiter As Global.Telerik.Windows.Controls.RadGridView

    '''<summary>
    '''radgrdMitarbeiter-Name
    '''</summary>
    Friend WithEvents radgrdMitarbeiter As Global.Telerik.Windows.Controls.RadGridView

    '''<summary>
    '''txbInfo-Name
    '''</summary>
    Friend WithEvents txbInfo As Global.System.Windows.Controls.TextBlock

    '''<summary>
    '''radbtnOK-Name
    '''</summary>
    Friend WithEvents radbtnOK As Global.Telerik.Windows.Controls.RadButton

    '''<summary>
    '''radbtnClose-Name
    '''</summary>
    Friend WithEvents radbtnClose As Global.Telerik.Windows.Controls.RadButton

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/PhotoAppSynchro;component/windows/kolonnen.xaml", System.UriKind.Relative)

        Global.System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.LayoutRoot = CType(target, System.Windows.Controls.Grid)
            Return
        End If
        If (connectionId = 2) Then
            Me.radcboKolonnen = CType(target, Telerik.Windows.Controls.RadComboBox)
            Return
        End If
        If (connectionId = 3) Then
            Me.radbtnKolonneAdd = CType(target, Telerik.Windows.Controls.RadButton)
            Return
        End If
        If (connectionId = 4) Then
            Me.radbtnKolonneDelete = CType(target, Telerik.Windows.Controls.RadButton)
            Return
        End If
        If (connectionId = 5) Then
            Me.radgrdKolonneMitarbeiter = CType(target, Telerik.Windows.Controls.RadGridView)
            Return
        End If
        If (connectionId = 6) Then
            Me.radgrdMitarbeiter = CType(target, Telerik.Windows.Controls.RadGridView)
            Return
        End If
        If (connectionId = 7) Then
            Me.txbInfo = CType(target, System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 8) Then
            Me.radbtnOK = CType(target, Telerik.Windows.Controls.RadButton)
            Return
        End If
        If (connectionId = 9) Then
            Me.radbtnClose = CType(target, Telerik.Windows.Controls.RadButton)
            Return
        End If
        Me._contentLoaded = True
    End Sub
End Class
