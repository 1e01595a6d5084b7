Namespace Common.UserControls.FindListUserControl
Partial Public Class FindListUserControl
    Inherits System.Windows.Controls.UserControl

    '''<summary>
    '''txtSuchbegriff-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen vorzunehmen, verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents txtSuchbegriff As Global.System.Windows.Controls.TextBox

    '''<summary>
    '''btnSuchbegriffLöschen-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen vorzunehmen, verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents btnSuchbegriffLöschen As Global.System.Windows.Controls.Button

    '''<summary>
    '''radgrdListPosition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen vorzunehmen, verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Friend WithEvents radgrdListPosition As Global.Telerik.Windows.Controls.RadGridView
End Class
End Namespace
