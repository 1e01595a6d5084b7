Partial Public Class Main
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    Friend WithEvents chkSamstagArbeitstag As System.Windows.Controls.CheckBox

    Friend WithEvents chkArbeitFeiertagZulassen As System.Windows.Controls.CheckBox

    Friend WithEvents chkTagesplanungAutoUploadToSelreVex As System.Windows.Controls.CheckBox

    Friend WithEvents chkTagesplanungAutoUploadToOutlook As System.Windows.Controls.CheckBox

    Friend WithEvents radcboOutlookKalender As Telerik.Windows.Controls.RadComboBox

    Friend WithEvents btnOutlookKalenderLöschen As System.Windows.Controls.Button

    Friend WithEvents radnumTagesplanungUploadZeitraumTage As Telerik.Windows.Controls.RadNumericUpDown

    Friend WithEvents radbtnProjektplanungÜbernehmen As Telerik.Windows.Controls.RadButton

    Friend WithEvents radcpiFarbe As Telerik.Windows.Controls.RadColorPicker

    Friend WithEvents radbtnMitarbeiterplanungÜbernehmen As Telerik.Windows.Controls.RadButton

    Friend WithEvents radcboBundesland As Telerik.Windows.Controls.RadComboBox

    Friend WithEvents radcboFeiertageJahr As Telerik.Windows.Controls.RadComboBox

    Friend WithEvents radgrdFeiertage As Telerik.Windows.Controls.RadGridView

    Friend WithEvents txtPLZ As System.Windows.Controls.TextBox

    Friend WithEvents radtabitmDatenübernahme As Telerik.Windows.Controls.RadTabItem

    Friend WithEvents chkDatenquelleJET As System.Windows.Controls.RadioButton

    Friend WithEvents chkDatenquelleSQL As System.Windows.Controls.RadioButton

    Friend WithEvents stpDatenübernahmeStamm As System.Windows.Controls.StackPanel

    Friend WithEvents chkDatenübernahmeMitarbeiter As System.Windows.Controls.CheckBox

    Friend WithEvents chkDatenübernahmeFahrzeugeGeräte As System.Windows.Controls.CheckBox

    Friend WithEvents chkDatenübernahmeLohnarten As System.Windows.Controls.CheckBox

    Friend WithEvents chkDatenübernahmeStandardprojekte As System.Windows.Controls.CheckBox

    Friend WithEvents raddtpStichtag As Telerik.Windows.Controls.RadDatePicker

    Friend WithEvents radgrdDatenübernahme As Telerik.Windows.Controls.RadGridView

    Friend WithEvents hypAuswahlLöschen As System.Windows.Documents.Hyperlink

    Friend WithEvents radbtnDatenübernahme As Telerik.Windows.Controls.RadButton

    Friend WithEvents txtProtokollImport As System.Windows.Controls.TextBox

    Friend WithEvents radbtnReorganisation_NachKa_Planer_BZP As Telerik.Windows.Controls.RadButton

    Friend WithEvents radbtnReorganisation_DMSImport_Bautagebücher As Telerik.Windows.Controls.RadButton

    Friend WithEvents chkBildAnzNichtAnzeigen As System.Windows.Controls.CheckBox

    Friend WithEvents radbtnPerfÜbernehmen As Telerik.Windows.Controls.RadButton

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
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/WinPlaner;component/main.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.Delegate
        Return System.Delegate.CreateDelegate(delegateType, Me, handler)
    End Function
End Class
