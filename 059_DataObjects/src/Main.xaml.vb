Imports System.Security
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.GridView
Imports Microsoft.Win32
Imports System
Imports System.Xaml
Imports System.Xml.Serialization
Imports System.Windows.Threading
Imports Common.VB.Classes
Imports DataObjects
Imports Enumerations
Imports Globals

''' <summary>
''' Interaction logic for Main.xaml
''' </summary>
Partial Public Class Main
    Inherits System.Windows.Window


#Region "Konstanten"
    ''' <summary>
    ''' As a WPF width this value is in device-independent units of 1/96 inch, so 320.0 is 320 / 96
    ''' = 3.33 inches at any screen DPI.
    ''' </summary>
    Private Const _dblDefaultWidthWinPlanerProjekt As Double = 320.0
    ''' <summary>
    ''' Same device-independent units as the default width above. 400.0 is 400 / 96 = 4.17 inches.
    ''' </summary>
    Private Const _dblColWidthBezeichnungMax As Double = 400.0      'Maximum (erlaubt) für Spalte "Bezeichnung" in Projekt-Gantt und Mitarbeiter-Gantt
    ''' <summary>
    ''' This matches the connection-string keyword for the database name. Connection-string keywords
    ''' are case-insensitive, so a text holding "Initial Catalog=" only matches this lower-case
    ''' value if the comparison ignores case.
    ''' </summary>
    Private Const _InitialCatalog As String = "initial catalog="

    ''' <summary>
    ''' Public constants are copied into every assembly that reads them when that assembly is
    ''' compiled. Changing one of these four values therefore also needs every such assembly to be
    ''' rebuilt. Any text that uses these names as parameter keys has to change with them.
    ''' </summary>
    Public Const ParaDateStart As String = "DateStart"
    Public Const ParaBauleiterNr As String = "BauleiterNummer"
    Public Const ParaPrjNrVelveLor As String = "PrjNr"
    Public Const ParaPrjRepVelveLor As String = "Reparatur"

#End Region

#Region "Felder"


    ''' <summary>
    ''' Unlike the timer above, this field is not WithEvents. Handlers for it can only be attached
    ''' with AddHandler, and they are not moved when the field is reassigned.
    ''' </summary>
    Private _dispTimer As DispatcherTimer

    Private _CustomFilterDescriptorProjekte As CustomFilterDescriptor
#End Region


#Region "Controls"

    '.Net/Xaml
    '---------
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radmnuitmVersionInfo As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmLinkBZP As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmLinkInfoboard As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmGeräteverwaltung As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmTagesplanungUploadToSelreVex As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmTagesplanungUploadToOutlook As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmBeenden As Telerik.Windows.Controls.RadMenuItem
    '.Net/Xaml
    Friend WithEvents grdNotizen As System.Windows.Controls.Grid
    '.Net/Xaml
    Friend WithEvents btnDeleteNotizen As System.Windows.Controls.Button
    '.Net/Xaml
    '.Net/Xaml
    Friend WithEvents borDynamicContent As System.Windows.Controls.Border
    '.Net/Xaml
    Friend WithEvents grdContentProjekte As System.Windows.Controls.Grid

    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    Friend WithEvents txbWochentag As System.Windows.Controls.TextBlock
    '.Net/Tk
    Friend WithEvents raddtpTagesplanung As Telerik.Windows.Controls.RadDatePicker
    '.Net/Tk
    Friend WithEvents radprgAuslastung As Telerik.Windows.Controls.RadProgressBar
    '.Net/Xaml
    Friend WithEvents txbAnzProjekte As System.Windows.Controls.TextBlock
    '.Net/Tk
    '.Net/Tk

    '.Net/Xaml
    '.Net/Tk
    Friend WithEvents radtabitmPlanungMitarbeiter As Telerik.Windows.Controls.RadTabItem
    '.Net/Xaml
    Friend WithEvents Mitarbeiterplanung As MitarbeiterPlanung
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    Friend WithEvents radtabitmJahresübersicht As Telerik.Windows.Controls.RadTabItem
    '.Net/Xaml

    '.Net/Xaml
    Friend WithEvents grdWochenplanungProjekt As System.Windows.Controls.Grid
    '.Net/Xaml
    '.Net/Xaml
    Friend WithEvents grdWochenplanungMitarbeiter As System.Windows.Controls.Grid
    '.Net/Xaml
    '.Net/Xaml
    Friend WithEvents stpViewTagesplan As System.Windows.Controls.StackPanel
    '.Net/Xaml
    Friend WithEvents chkFunktionsleiste As System.Windows.Controls.CheckBox
    '.Net/Xaml
    '.Net/Tk
    Friend WithEvents radsldRowHeightTileView As Telerik.Windows.Controls.RadSlider
    '.Net/Tk
    Friend WithEvents radbtnSwitchWocheProjekt As Telerik.Windows.Controls.RadButton
    '.Net/Xaml
    Friend WithEvents txbSwitchViewWocheProjekt As System.Windows.Controls.TextBlock
    '.Net/Tk
    Friend WithEvents radbtnSwitchWocheMitarbeiter As Telerik.Windows.Controls.RadButton
    '.Net/Xaml
    Friend WithEvents txbSwitchViewWocheMitarbeiter As System.Windows.Controls.TextBlock
    '.Net/Xaml
    Friend WithEvents stpViewWochenplan As System.Windows.Controls.StackPanel
    '.Net/Tk
    Friend WithEvents radbtnSwitchTag As Telerik.Windows.Controls.RadButton
    '.Net/Xaml
    Friend WithEvents txbSwitchViewTag As System.Windows.Controls.TextBlock
    '.Net/Xaml
    Friend WithEvents chkArbAuftragAnzeigen As System.Windows.Controls.CheckBox
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radoutNavigation As Telerik.Windows.Controls.RadOutlookBar
    '.Net/Tk
    Friend WithEvents radobiProjekte As Telerik.Windows.Controls.RadOutlookBarItem
    '.Net/Tk
    Friend WithEvents radexpResourcen As Telerik.Windows.Controls.RadExpander
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radtabitmProjekte As Telerik.Windows.Controls.RadTabItem
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radconmnuProjekt As Telerik.Windows.Controls.RadContextMenu
    '.Net/Tk
    Friend WithEvents radmnuitmEdit As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmDelete As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmInsert As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmÜbersicht As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radmnuitmPhotoShow As Telerik.Windows.Controls.RadMenuItem
    '.Net/Tk
    Friend WithEvents radgrdColPrjNr As Telerik.Windows.Controls.GridViewDataColumn
    '.Net/Tk
    Friend WithEvents radgrdSuchbegriff As Telerik.Windows.Controls.GridViewDataColumn
    '.Net/Tk
    Friend WithEvents radgrdcolProjekteFotos As Telerik.Windows.Controls.GridViewDataColumn
    '.Net/Tk
    Friend WithEvents radgrdProjekteStandard As Telerik.Windows.Controls.RadGridView
    '.Net/Tk
    Friend WithEvents radtabitmMitarbeiter As Telerik.Windows.Controls.RadTabItem
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radcboitmModusKolonne As Telerik.Windows.Controls.RadComboBoxItem
    '.Net/Xaml
    Friend WithEvents chkMitarbeiterAktiv As System.Windows.Controls.CheckBox
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radtabitmFahrzeuge As Telerik.Windows.Controls.RadTabItem
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radtabitmMaschinen As Telerik.Windows.Controls.RadTabItem
    '.Net/Tk
    '.Net/Tk
    Friend WithEvents radobiStammdaten As Telerik.Windows.Controls.RadOutlookBarItem
    '.Net/Tk
    Friend WithEvents radbtnStammdatenMitarbeiter As Telerik.Windows.Controls.RadButton
    '.Net/Tk
    Friend WithEvents radbtnStammdatenKolonnen As Telerik.Windows.Controls.RadButton
    '.Net/Tk
    Friend WithEvents radbtnStammdatenFahrzeuge As Telerik.Windows.Controls.RadButton
    '.Net/Tk
    Friend WithEvents radbtnStammdatenMaschinen As Telerik.Windows.Controls.RadButton
    '.Net/Tk
    Friend WithEvents radbtnStammdatenLohnarten As Telerik.Windows.Controls.RadButton
    '.Net/Tk
    Friend WithEvents radbtnStammdatenProjektStandard As Telerik.Windows.Controls.RadButton
    '.Net/Tk
    Friend WithEvents radobiDrucken As Telerik.Windows.Controls.RadOutlookBarItem
    '.Net/Xaml
    '.Net/Tk
    Friend WithEvents radobiKonfiguration As Telerik.Windows.Controls.RadOutlookBarItem
    '.Net/Tk
    Friend WithEvents radtabKonfiguration As Telerik.Windows.Controls.RadTabControl
    '.Net/Tk
    Friend WithEvents radnumPrjFensterHeightDetail As Telerik.Windows.Controls.RadNumericUpDown
    '.Net/Tk
    Friend WithEvents radnumPrjFensterWidthDetail As Telerik.Windows.Controls.RadNumericUpDown
    '.Net/Tk
    Friend WithEvents radnumPrjFensterHeightKomfort As Telerik.Windows.Controls.RadNumericUpDown
    '.Net/Tk
    Friend WithEvents radnumPrjFensterWidthKomfort As Telerik.Windows.Controls.RadNumericUpDown
    '.Net/Xaml
    Friend WithEvents chkTabControlTagesplanungMehrzeilig As System.Windows.Controls.CheckBox
    '.Net/Xaml
    Friend WithEvents txtPrjColHeader1 As System.Windows.Controls.TextBox
    '.Net/Xaml
    Friend WithEvents chkPrjColHeader1 As System.Windows.Controls.CheckBox
    '.Net/Tk
    Friend WithEvents radcpiFarbeProjektBLColor As Telerik.Windows.Controls.RadColorPicker
    '.Net/Xaml
    Friend WithEvents txtPrjColHeader2 As System.Windows.Controls.TextBox
    '.Net/Xaml
    Friend WithEvents chkPrjColHeader2 As System.Windows.Controls.CheckBox
    '.Net/Tk
    Friend WithEvents radcpiFarbeProjektTLColor As Telerik.Windows.Controls.RadColorPicker
    '.Net/Tk
    Friend WithEvents radcpiFarbeProjektVMNMColor As Telerik.Windows.Controls.RadColorPicker
    '.Net/Tk
    Friend WithEvents radcpiFarbeProjektÜbersicht As Telerik.Windows.Controls.RadColorPicker
    '.Net/Tk
    Friend WithEvents radnumProjekteAnzeigenInaktiv As Telerik.Windows.Controls.RadNumericUpDown

    '.Net/Xaml
    Friend WithEvents chkNotizenAnzeigen As System.Windows.Controls.CheckBox
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml


    '.Net/Tk
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml

    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
    '.Net/Tk
    '.Net/Xaml
    '.Net/Tk
#End Region


End Class
