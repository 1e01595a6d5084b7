Partial Public Class Main

    Inherits System.Windows.Window

    Friend WithEvents radsldVisibleWeeks As Telerik.Windows.Controls.RadSlider
    Friend WithEvents txbVisibleWeeks As System.Windows.Controls.TextBlock
    Friend WithEvents radbtnAnsicht As Telerik.Windows.Controls.RadButton
    Friend WithEvents stpWeather As System.Windows.Controls.StackPanel
    Friend WithEvents radpanFunktionsleiste As Telerik.Windows.Controls.RadPane
    Friend WithEvents radoutNavigation As Telerik.Windows.Controls.RadOutlookBar
    Friend WithEvents radobiProjekte As Telerik.Windows.Controls.RadOutlookBarItem
    Friend WithEvents StackPanel1 As System.Windows.Controls.StackPanel
    Friend WithEvents stpFocus As System.Windows.Controls.StackPanel
    Friend WithEvents actbProjektNr As AutoCompleteTextBox.Editors.AutoCompleteTextBox
    Friend WithEvents radbtnProjektÖffnen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektSuchen As Telerik.Windows.Controls.RadButton
    Friend WithEvents chkAktiviert As System.Windows.Controls.CheckBox
    Friend WithEvents radexpProjekt As Telerik.Windows.Controls.RadExpander
    Friend WithEvents txbProjektKunde As System.Windows.Controls.TextBlock
    Friend WithEvents txbProjektSuchbegriff As System.Windows.Controls.TextBlock
    Friend WithEvents txbProjektBezeichnung As System.Windows.Controls.TextBlock
    Friend WithEvents txbProjektTelefon As System.Windows.Controls.TextBlock
    Friend WithEvents radbtnProjektImport As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnReparaturImport As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektEdit As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektLöschen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektBausteineEinfügen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektBausteineNeu As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektAbhängigkeitenLöschen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnRechnungPrüfen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnGerüstPlanung As Telerik.Windows.Controls.RadButton
    Friend WithEvents radexpGeräteFahrzeugeProjektarten As Telerik.Windows.Controls.RadExpander
    Friend WithEvents radtabGeräteFahrzeugeProjektarten As Telerik.Windows.Controls.RadTabControl
    Friend WithEvents radtabitmGeräte As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents radgrdMaschinen As Telerik.Windows.Controls.RadGridView
    Friend WithEvents radtabitmFahrzeuge As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents radgrdFahrzeuge As Telerik.Windows.Controls.RadGridView
    Friend WithEvents radtabitmProjektarten As Telerik.Windows.Controls.RadTabItem
    Friend WithEvents radgrdProjektArten As Telerik.Windows.Controls.RadGridView
    Friend WithEvents chkProjektArtAnwenden As System.Windows.Controls.CheckBox
    Friend WithEvents radobiStammdaten As Telerik.Windows.Controls.RadOutlookBarItem
    Friend WithEvents radbtnStammdatenMitarbeiter As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenKolonnen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenFahrzeuge As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenMaschinen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenProjektArten As Telerik.Windows.Controls.RadButton
    Friend WithEvents radobiDrucken As Telerik.Windows.Controls.RadOutlookBarItem
    Friend WithEvents ucDruckAuswahl As DruckAuswahl

End Class
