Partial Public Class Main
    Inherits System.Windows.Window
    
    Friend WithEvents radmnuitmExit As Global.Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents borContent As Global.System.Windows.Controls.Border
    
    Friend WithEvents rowAdresse As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents stpStichtag As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents raddtpStichtag As Global.Telerik.Windows.Controls.RadDatePicker
    
    Friend WithEvents rowBereich As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowAnrede As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowName1 As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowName2 As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowName3 As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowName4 As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowStraße As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowOrt As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowSeperator As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents rowTelefon As Global.System.Windows.Controls.RowDefinition
    
    Friend WithEvents txbBereich As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbNummer As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents radbtnSearch As Global.Telerik.Windows.Controls.RadButton
    
    Friend WithEvents radbtnMap As Global.Telerik.Windows.Controls.RadButton
    
    Friend WithEvents txbAnrede As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbName1 As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbName2 As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbName3 As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbName4 As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbStraße As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbOrt As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txbTelefon As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents GeoMapKunde As GeoMap
    
    Friend WithEvents radtreÜbersicht As Global.Telerik.Windows.Controls.RadTreeView
    
    Friend WithEvents radtreitmKundenGesamt As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents stpKundenGesamt As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents lblPlaceHolderGesamteKundendaten As Global.System.Windows.Controls.Label
    
    Friend WithEvents radtreitmÜbersichtProjekte As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents radtreitmÜbersichtAufträge As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents radtreDetails As Global.Telerik.Windows.Controls.RadTreeView
    
    Friend WithEvents radconTreeView As Global.Telerik.Windows.Controls.RadContextMenu
    
    Friend WithEvents radmnuOrdnerNeu As Global.Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents txtOrdnerNeuName As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents btnOrdnerNeu As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnOrdnerCancel As Global.System.Windows.Controls.Button
    
    Friend WithEvents radmnuOrdnerExplorer As Global.Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents radmnuOrdnerLöschen As Global.Telerik.Windows.Controls.RadMenuItem
    
    Friend WithEvents radtreitmPrjÜbersicht As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents stpÜbersichtProjekt As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents txbradtreitmPrjÜbersichtAnzahl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents lblPlaceHolderProjekt As Global.System.Windows.Controls.Label
    
    Friend WithEvents radtreitmRepÜbersicht As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents stpÜbersichtReparatur As Global.System.Windows.Controls.StackPanel
    
    Friend WithEvents txbradtreitmRepÜbersichtAnzahl As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents lblPlaceHolderReparatur As Global.System.Windows.Controls.Label
    
    Friend WithEvents radtreitmNotizen As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents txbMasterNotizen As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents radtreitmTelefonNotizen As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents txbMasterTelefonNotizen As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents radtreitmSprachnotizen As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents txbMasterSprachnotizen As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents radtreitmOP As Global.Telerik.Windows.Controls.RadTreeViewItem
    
    Friend WithEvents txbMasterOP As Global.System.Windows.Controls.TextBlock
End Class
