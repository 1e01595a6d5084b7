' Declares the state and control references of a Telerik-based WPF main window. These include a
' background worker and a dispatcher timer, drag-and-drop and import helpers, cached lists,
' before/after edit values, and fields for menus, tab views, schedule views, grids, charts and
' settings inputs. Every Friend field is declared WithEvents, so any Sub of the class can attach
' to that object's events with a Handles clause, and assigning a new object to the field moves
' those handlers to it. The class body holds only fields, constants and one shared routed-event
' field.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Telerik.Windows.Controls

Namespace WinBZP
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Main
    Inherits System.Windows.Window


    ''' <summary>
    ''' DoWork of a BackgroundWorker runs on a thread-pool thread, so work there must not touch the
    ''' controls below; ProgressChanged and RunWorkerCompleted are raised through the
    ''' synchronization context active when RunWorkerAsync was called, which is the UI thread if it
    ''' was started from it.
    ''' </summary>
    Private _backgroundWorker As BackgroundWorker


    ''' <summary>
    ''' Takes an item typed as Object and returns whether it passes; it is Nothing until assigned,
    ''' so it must be checked before it is invoked.
    ''' </summary>
    Private m_groupFilter As Func(Of Object, Boolean)


    ''' <summary>
    ''' Declared WithEvents like the controls, so these two non-visual helpers can have their events
    ''' handled through Handles clauses.
    ''' </summary>
    Friend WithEvents VelveLorImport As VelveLorImport
    Friend WithEvents CustomDragDropBehavior As CustomDragDropBehavior


#Region "Member"

    ''' <summary>
    ''' The two tooltip texts cover the two states of one toggle: one offers all projects including
    ''' deactivated ones, the other only activated ones. Const fields are compile-time constants and
    ''' are implicitly shared.
    ''' </summary>
    Const _DefaultToolTipStatusOff As String = "alle Projekte anzeigen, auch deaktivierte..."
    Const _DefaultToolTipStatusOn As String = "nur aktivierte Projekte anzeigen..."

    ''' <summary>
    ''' Ends with a trailing space so that a remaining time can be appended directly without extra
    ''' spacing.
    ''' </summary>
    Const _DefTextAktualisierung As String = "nächste Aktualisierung erfolgt in "


    ''' <summary>
    ''' Keeping both a default and an expanded width lets the navigation column be switched between
    ''' them and restored exactly; both are 0 until assigned.
    ''' </summary>
    Private _dblColWidthNavigationDefault As Double
    Private _dblColWidthNavigationExpanded As Double

    Private _curDefault As Cursor

    ''' <summary>
    ''' A public field rather than a property, so it raises no change notification and WPF bindings
    ''' cannot observe it; it stays False until set.
    ''' </summary>
    Public _bolMainLoaded As Boolean

    Private _ProjektÜbersichtBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase)


    ''' <summary>
    ''' The name before and after an edit are kept as a pair so the two can be compared once the
    ''' edit ends.
    ''' </summary>
    Private _strResNameBeforeEdit As String
    Private _strResNameAfterEdit As String

    Private _strPrjNrBringIntoView As String

    ''' <summary>
    ''' Dim at class level declares a Private field; the Boolean starts as False.
    ''' </summary>
    Dim _ColorChanged As Boolean

    ''' <summary>
    ''' A DispatcherTimer raises Tick on its dispatcher's thread, so its handler can update controls
    ''' such as txbRefreshTimer without marshalling; the Int32 interval carries no unit by itself.
    ''' </summary>
    Private _dispTimer As DispatcherTimer
    Private _intRefreshIntervall As Int32

    ''' <summary>
    ''' Dim here is a Private field; the list is Nothing until assigned, so it must be created
    ''' before items are added.
    ''' </summary>
    Dim _ProjektListeSpecial As List(Of DataObjects.ProjektAuswahl)

#Region "Ereignisse - Routed"

    ''' <summary>
    ''' Shared ReadOnly gives one RoutedEvent identifier for all Main windows; it can be assigned
    ''' only in a field initializer or a Shared Sub New and is Nothing until then.
    ''' </summary>
    Public Shared ReadOnly ToolTipOpeningEvent As RoutedEvent


#End Region

#End Region

    Private _EventHandlerIsActive As Boolean


#Region "Private Methods"

#End Region

    ''' <summary>
    ''' IAppointment is an interface, so this holds a reference; it only stays a true before-edit
    ''' state if a separate copy is stored rather than the appointment being edited.
    ''' </summary>
    Private _appBeforeEditing As Telerik.Windows.Controls.ScheduleView.IAppointment


    ''' <summary>
    ''' Shared, so one value is seen by every Main instance and by Shared members; a value left from
    ''' an earlier drag stays until overwritten.
    ''' </summary>
    Private Shared _DropFahrzeugMaschine As DataObjects.FahrzeugMaschine
    Private Shared _DropProjektArt As DataObjects.ProjektArt

    Friend WithEvents borWait As Border
    Friend WithEvents txbInfoText As TextBlock
    Friend WithEvents rowProjektübersicht As RowDefinition
    Friend WithEvents rowProjektkalender As RowDefinition

    Friend WithEvents radmnuMain As RadMenu

    Friend WithEvents radmnuitmProjektNeu As RadMenuItem

    Friend WithEvents radmnuitmBauphaseDelete As RadMenuItem
    Friend WithEvents radmnuitmBauphaseInsert As RadMenuItem
    Friend WithEvents radmnuitmBauphaseSplit As RadMenuItem

    Friend WithEvents radmnuitmToday As RadMenuItem

    Friend WithEvents radmnuitmInfo As RadMenuItem
    Friend WithEvents radmnuitmRefreshAll As RadMenuItem
    Friend WithEvents radmnuitmInfo2 As RadMenuItem

    Friend WithEvents radmnuitmWinPlaner As RadMenuItem
    Friend WithEvents radmnuitmBeenden As RadMenuItem

    Friend WithEvents lblEventHandler As System.Windows.Controls.Label

    Friend WithEvents stpInfoboard As StackPanel
    Friend WithEvents txbRefreshTimer As TextBlock
    Friend WithEvents stpAnsicht As StackPanel
    Friend WithEvents radcboAnsicht As RadComboBox

    Friend WithEvents stpBauleiter As StackPanel
    Friend WithEvents radcboBauleiter As RadComboBox

    Friend WithEvents borRepOrArbAuf As Border
    Friend WithEvents lblRepOrArbAuf As System.Windows.Controls.Label
    Friend WithEvents grdRepArbAuf As Grid
    Friend WithEvents grdStandardplanung As Grid

    ''' <summary>
    ''' The schedule view, its timeline view definition and its context menu are wired as separate
    ''' WithEvents fields, so view, definition and menu events are handled independently.
    ''' </summary>
    Friend WithEvents radSchedProjektÜbersicht As RadScheduleView
    Friend WithEvents radschedViewTimeLineProjektÜbersicht As TimelineViewDefinition
    Friend WithEvents radctmPrjÜbersicht As RadContextMenu

    ''' <summary>
    ''' These menu items act on the project overview schedule above.
    ''' </summary>
    Friend WithEvents radmnuPrjÜbersichtBearbeiten As RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtLöschen As RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtHinzufügen As RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtUnterbrechen As RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtZusammenfassen As RadMenuItem


    Friend WithEvents radmnuResourcenZuordnung As RadMenuItem
    Friend WithEvents radmnuArbZeitVelvelorReset As RadMenuItem
    Friend WithEvents radmnuResourcenZuordnungDetail As RadMenuItem
    Friend WithEvents radmnuProjektArtReset As RadMenuItem

    Friend WithEvents radmnuWinPlan As RadMenuItem

    Friend WithEvents grdKolonnenplanung As Grid
    Friend WithEvents Kolonnenplanung As Kolonnenplanung

    Friend WithEvents radtabAnsichten As RadTabControl

    ''' <summary>
    ''' Each view tab item is paired with the user control it hosts, so tab selection events and
    ''' control events can be handled separately.
    ''' </summary>
    Friend WithEvents radtabitmViewProjektkalender12Monate As RadTabItem
    Friend WithEvents Jahresübersicht As Jahresübersicht

    Friend WithEvents radtabitmViewProjektkalender As RadTabItem
    Friend WithEvents ProjektÜbersichtBauleiter As ProjektÜbersichtBauleiter

    Friend WithEvents radtabitmBauleiterGrid As RadTabItem
    Friend WithEvents ProjektÜbersichtBauleiterTabelle As ProjektÜbersichtBauleiterTabelle

    Friend WithEvents radtabitmViewGeräte As RadTabItem
    Friend WithEvents ProjektÜbsersichtGeräte As ProjektÜbersichtGeräte


    Friend WithEvents radtabitmViewMitarbeiter As RadTabItem
    Friend WithEvents ProjektÜbersichtMitarbeiter As ProjektÜbersichtMitarbeiter


    Friend WithEvents stpVisibleDays As StackPanel

    Friend WithEvents chkFunktionsleiste As CheckBox


    Friend WithEvents chkProjektKalender As CheckBox

    Friend WithEvents hypReferenzen As System.Windows.Documents.Hyperlink


    Friend WithEvents radsldVisibleWeeks As RadSlider
    Friend WithEvents txbVisibleWeeks As TextBlock

    Friend WithEvents radbtnAnsicht As RadButton
    Friend WithEvents stpWeather As StackPanel
    Friend WithEvents radpanFunktionsleiste As RadPane
    Friend WithEvents radoutNavigation As RadOutlookBar

    Friend WithEvents radobiProjekte As RadOutlookBarItem

    Friend WithEvents StackPanel1 As StackPanel
    Friend WithEvents stpFocus As StackPanel
    ''' <summary>
    ''' Typed from the AutoCompleteTextBox.Editors namespace rather than the standard WPF TextBox.
    ''' </summary>
    Friend WithEvents actbProjektNr As AutoCompleteTextBox.Editors.AutoCompleteTextBox
    Friend WithEvents radbtnProjektÖffnen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnProjektSuchen As Telerik.Windows.Controls.RadButton
    Friend WithEvents chkAktiviert As CheckBox

    Friend WithEvents radexpProjekt As RadExpander
    Friend WithEvents txbProjektKunde As TextBlock
    Friend WithEvents txbProjektSuchbegriff As TextBlock
    Friend WithEvents txbProjektBezeichnung As TextBlock

    Friend WithEvents txbProjektTelefon As TextBlock
    Friend WithEvents radbtnProjektImport As RadButton
    Friend WithEvents radbtnReparaturImport As RadButton


    Friend WithEvents radbtnProjektEdit As RadButton
    Friend WithEvents radbtnProjektLöschen As RadButton
    Friend WithEvents radbtnProjektBausteineEinfügen As RadButton
    Friend WithEvents radbtnProjektBausteineNeu As RadButton
    Friend WithEvents radbtnProjektAbhängigkeitenLöschen As RadButton
    Friend WithEvents radbtnRechnungPrüfen As RadButton
    Friend WithEvents radbtnGerüstPlanung As RadButton

    ''' <summary>
    ''' The three tab items each host one grid, for machines, vehicles and project types in that
    ''' order.
    ''' </summary>
    Friend WithEvents radexpGeräteFahrzeugeProjektarten As RadExpander
    Friend WithEvents radtabGeräteFahrzeugeProjektarten As RadTabControl
    Friend WithEvents radtabitmGeräte As RadTabItem
    Friend WithEvents radgrdMaschinen As RadGridView
    Friend WithEvents radtabitmFahrzeuge As RadTabItem
    Friend WithEvents radgrdFahrzeuge As RadGridView
    Friend WithEvents radtabitmProjektarten As RadTabItem
    Friend WithEvents radgrdProjektArten As RadGridView
    Friend WithEvents chkProjektArtAnwenden As CheckBox


    Friend WithEvents radobiStammdaten As RadOutlookBarItem
    Friend WithEvents radbtnStammdatenMitarbeiter As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenKolonnen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenFahrzeuge As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenMaschinen As Telerik.Windows.Controls.RadButton
    Friend WithEvents radbtnStammdatenProjektArten As Telerik.Windows.Controls.RadButton

    Friend WithEvents radobiDrucken As RadOutlookBarItem
    ''' <summary>
    ''' A user control hosted in the print outlook bar item.
    ''' </summary>
    Friend WithEvents ucDruckAuswahl As DruckAuswahl


    Friend WithEvents radobiKonfiguration As RadOutlookBarItem
    Friend WithEvents radgrdFarben As RadGridView
    Friend WithEvents radmnuFarben As RadContextMenu
    Friend WithEvents radmnuitmCopy As RadMenuItem


    Friend WithEvents chkSamstagArbeit As CheckBox
    Friend WithEvents chkGeräteAnzeigen As CheckBox
    Friend WithEvents chkFahrzeugeAnzeigen As CheckBox
    Friend WithEvents radbtnFarbenBauphasenÜbernehmen As Telerik.Windows.Controls.RadButton

    ''' <summary>
    ''' These inputs come in matching triples numbered 1 to 3: a numeric input, a radio button and a
    ''' progress bar per level, sharing one color selector.
    ''' </summary>
    Friend WithEvents radnumAmpel1 As RadNumericUpDown
    Friend WithEvents radnumAmpel2 As RadNumericUpDown
    Friend WithEvents radnumAmpel3 As RadNumericUpDown
    Friend WithEvents radFarbeAuslastung1 As RadioButton
    Friend WithEvents radFarbeAuslastung2 As RadioButton
    Friend WithEvents radFarbeAuslastung3 As RadioButton
    Friend WithEvents radprgFarbeAuslastung1 As RadProgressBar
    Friend WithEvents radprgFarbeAuslastung2 As RadProgressBar
    Friend WithEvents radprgFarbeAuslastung3 As RadProgressBar
    Friend WithEvents radcolAuslastung As RadColorSelector

    ''' <summary>
    ''' A Telerik date picker, whose selected date is nullable and may be empty.
    ''' </summary>
    Friend WithEvents raddtpStichtagRückwirkend As Telerik.Windows.Controls.RadDatePicker

    Friend WithEvents radbtnAmpelÜbernehmen As Telerik.Windows.Controls.RadButton

    Friend WithEvents txbAnzahlMitarbeiterInfo As TextBlock
    Friend WithEvents radnumMitarbeiterAnzahl As RadNumericUpDown
    Friend WithEvents radgrdMitarbeiter As RadGridView
    Friend WithEvents radbtnMitarbeiterAnzahlÜbernehmen As Telerik.Windows.Controls.RadButton

    Friend WithEvents txbHeaderFeiertage As TextBlock
    Friend WithEvents radcboBundesland As RadComboBox
    Friend WithEvents radcboFeiertageJahr As RadComboBox
    Friend WithEvents radgrdFeiertage As RadGridView

    Friend WithEvents txtPLZ As TextBox

    Friend WithEvents hypCheckMitarbeiterbezüge As System.Windows.Documents.Hyperlink

    ''' <summary>
    ''' Two radio buttons choose a view, each with its own option checkboxes, confirmed by the
    ''' button below.
    ''' </summary>
    Friend WithEvents radAnsichtStandard As RadioButton
    Friend WithEvents chkAnsichtStandardMitKolonne As CheckBox
    Friend WithEvents chkAnsichtStandardMitRechnung As CheckBox

    Friend WithEvents radAnsichtKolonne As RadioButton
    Friend WithEvents chkAnsichtKolonneMitSuchbegriff As CheckBox

    Friend WithEvents radbtnAnsichtStandardKolonneÜbernehmen As RadButton

    ''' <summary>
    ''' Two numeric inputs for the scaffolding settings, confirmed together by the button below.
    ''' </summary>
    Friend WithEvents radnumGerüstStichtag As RadNumericUpDown
    Friend WithEvents radnumGerüstVerlängern As RadNumericUpDown

    Friend WithEvents radbtnGerüstPlanungÜbernehmen As RadButton


    ''' <summary>
    ''' Each chart tab pairs a chart with the controls that refresh it; the first uses a from/to
    ''' date range confirmed by its OK button.
    ''' </summary>
    Friend WithEvents radtabChart As Telerik.Windows.Controls.RadTabControl
    Friend WithEvents radtabitmAuslastungBeobachtungszeitraum As RadTabItem
    Friend WithEvents radchartMitarbeiterAuslastungZeitraum As RadChart
    Friend WithEvents raddtpAuslastungVon As Telerik.Windows.Controls.RadDatePicker
    Friend WithEvents raddtpAuslastungBis As Telerik.Windows.Controls.RadDatePicker
    Friend WithEvents btnAuslastungOK As Button

    Friend WithEvents radtabitmAuslastung6Monate As RadTabItem
    Friend WithEvents radchartMitarbeiterAuslastung6Monate As RadChart
    Friend WithEvents btnRefreshMitarbeiterAuslastung6Monate As Button

    Friend WithEvents radtabitmAuswertungProjektArten As RadTabItem
    Friend WithEvents radchartProjektarten As RadChart
    Friend WithEvents btnRefreshProjektarten As Button


End Class


End Namespace
