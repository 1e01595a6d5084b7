#Region "Imports"

Imports CommonPlanBZP
Imports Common.VB.Data.Entities
Imports Telerik.Windows.Controls.Map
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports System.Windows.Threading
Imports System.Threading.Tasks
Imports Common.VB.Data
Imports System.Windows.Controls.Primitives
Imports ViewModels
Imports Classes
Imports Common.VB.Classes.WeatherForecast
Imports Common.VB.Classes.Geocoding
Imports Calvario.OpenWeatherMap.Contract

#End Region

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Karte"

    Private Async Function RefreshAdressenKarteAsync() As Task

        Try
            ' While _KarteWnd is Nothing, no addresses are loaded or geocoded.
            If IsNothing(_KarteWnd) Then Exit Function

            Dim enuAdressen As List(Of AdresseKarteViewModel)
            Dim lngSpalten As Integer
            If AppSettings.DemoModus Then
                ' Assigning Nothing and then reading the property straight back leaves the list
                ' entirely to the property's getter. If that getter yields Nothing, the For Each
                ' below throws and the error dialog appears instead of the map. The same applies
                ' to AdressenKarte in the other branch.
                AppData.AdressenKarteDemo = Nothing
                enuAdressen = AppData.AdressenKarteDemo
            Else
                AppData.AdressenKarte = Nothing
                enuAdressen = AppData.AdressenKarte
            End If

            ' Addresses are geocoded one after another, each lookup awaited before the next
            ' starts. If any single lookup throws, DisplayData is skipped for the whole list, so
            ' no partially located list is handed to the window.
            For Each enuKarte In enuAdressen
                enuKarte.Location = Await MapToolSet.GetLocationAsync(enuKarte.Adresse)
            Next
            ' The column count handed to DisplayData depends on the mode, so keep it in step with
            ' the list chosen above for that mode.
            lngSpalten = If(AppSettings.DemoModus, 16, 13)

            _KarteWnd.DisplayData(enuAdressen, AppData.Rubriken, lngSpalten)

        Catch ex As Exception
            ' Exceptions are caught inside the async function, so the returned task completes
            ' normally and the user sees the error as a dialog.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Function

#End Region

#Region "Wetter"

    Private Async Function RefreshWetterVorhersageAsync() As Task

        Try
            Dim vmWetter As New WetterVorhersageViewModel()
            ' The view model is bound before anything is awaited, so the control can show the
            ' loading state while the request runs.
            ucWetterVorhersage.DataContext = vmWetter
            vmWetter.IsLoading = True

            ' The null-conditional operator leaves strPLZ Nothing when no company address is
            ' loaded, and it is passed on to the forecast request unchanged.
            Dim strPLZ As String = AppData.FirmenAdresse?.PLZ
            Dim strNKZ As String = AppData.FirmenAdresse?.NKZ
            ' A missing or empty country code falls back to "D". The same value is given to both
            ' the provider and the forecast request, so they always agree.
            If String.IsNullOrEmpty(strNKZ) Then
                strNKZ = "D"
            End If

            ' Provider, geocoder factory and service are built anew on every refresh. 7 is the
            ' number of forecast days requested from the provider.
            Dim objProvider As New OpenWeatherForecastProvider(strNKZ, 7, Consts.WeatherIconStyle.Colored)
            Dim objGeocoderFactory As New GeocoderFactory()
            Dim objService As New WeatherForecastService(objProvider)
            Dim lstWetter As List(Of WeatherInfo) = Await objService.GetWeatherForecastAsync(strPLZ, strNKZ)

            ' Loading is switched off before the entries are added. A Nothing result makes ForEach
            ' throw, which ends in the error dialog.
            vmWetter.IsLoading = False
            lstWetter.ForEach(Sub(wi) vmWetter.WeatherInfos.Add(New WeatherInfoViewModel(wi)))

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Function

#End Region

End Class

Namespace Common.VB.Classes
    ''' <summary>
    ''' ComVisible exposes this enum to COM clients, which work only with the numeric values.
    ''' Existing values must stay unchanged; add new members rather than renumbering. Values are
    ''' grouped in blocks of hundreds with related entries after the block base, e.g. WinMailPro =
    ''' 1201 follows WinMail = 1200.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Enum EnumModul
        ''' <summary>
        ''' Unbekannter Wert. Standard Wert für uninitialisierte Enumerationen
        ''' </summary>
        Unbekannt = 0
        ''' <summary>
        ''' VelveLor
        ''' </summary>
        VelveLor = 100
        ''' <summary>
        ''' Projekt-Holzliste
        ''' </summary>
        ProjektHolzliste = 101
        ''' <summary>
        ''' VelveLor Standard
        ''' </summary>
        VelveLorStandard = 102
        ''' <summary>
        ''' Outlook Plugin
        ''' </summary>
        Outlook = 103
        ''' <summary>
        ''' Variantenrechnung
        ''' </summary>
        VariantenRechnung = 104
        ''' <summary>
        ''' ÖNorm-Modul
        ''' </summary>
        OeNorm = 105
        ''' <summary>
        ''' BRZ-Schnittstelle
        ''' </summary>
        BRZSchnittstelle = 106
        ''' <summary>
        ''' WinCAD3D-Import
        ''' </summary>
        WinCAD3DImport = 107
        ''' <summary>
        ''' Geldbewegungsjournal
        ''' </summary>
        GBG = 108
        ''' <summary>
        ''' GoBD
        ''' </summary>
        GoBD = 109
        ''' <summary>
        ''' Import und Export von GAEB Dateien und deren Daten
        ''' </summary>
        GAEB = 110
        ''' <summary>
        ''' Lohnbuchhaltung
        ''' </summary>
        Akkordlohn = 111
        ''' <summary>
        ''' Zeiterfassung
        ''' </summary>
        WinZeit = 112
        ''' <summary>
        ''' CalDe Calc
        ''' </summary>
        CaldeCalc = 113
        ''' <summary>
        ''' Chefinformationssystem
        ''' </summary>
        ChefInfoSystem = 114
        ''' <summary>
        ''' Codex-App
        ''' </summary>
        CodexApp = 115
        ''' <summary>
        ''' Immo-Modul
        ''' </summary>
        Immo = 116
        ''' <summary>
        ''' Telefonbuch auf CD
        ''' </summary>
        TelBuchCD = 117
        ''' <summary>
        ''' TomTom WEBFLEET
        ''' </summary>
        TomTomWebfleet = 118
        ''' <summary>
        ''' WinDITIME
        ''' </summary>
        DiTime = 119
        ''' <summary>
        ''' LANNOVEL Schnittstelle
        ''' </summary>
        LANNOVEL = 120
        ''' <summary>
        ''' Ausschreiben.de
        ''' </summary>
        AusschreibenDE = 121
        ''' <summary>
        ''' WinAusbau
        ''' </summary>
        WinAusbau = 122
        ''' <summary>
        ''' Rapport
        ''' </summary>
        Rapport = 123
        ''' <summary>
        ''' MAREON
        ''' </summary>
        Mareon = 124
        ''' <summary>
        ''' Leistungen Dach
        ''' </summary>
        LeistungenDach = 125
        ''' <summary>
        ''' QuickLohn
        ''' </summary>
        QuickLohn = 126
        ''' <summary>
        ''' WinLohn
        ''' </summary>
        Lodas = 127
        ''' <summary>
        ''' Lohn und Gehalt
        ''' </summary>
        LohnUndGehalt = 128
        ''' <summary>
        ''' XRechnung
        ''' </summary>
        XRechnung = 129
        ''' <summary>
        ''' Sage HR Suite Import/Export
        ''' </summary>
        SageHRSuiteImportExport = 130
        ''' <summary>
        ''' Drohnen Aufmaß
        ''' </summary>
        DrohnenAufmass = 131
        ''' <summary>
        ''' e-Rech Paket
        ''' </summary>
        ERechPaket = 132
        ''' <summary>
        ''' IDS Commander Schnittstelle
        ''' </summary>
        IDSSchnittstelle = 133

        ''' <summary>
        ''' WinBZP
        ''' </summary>
        WinBZP = 200

        ''' <summary>
        ''' WinPLaner
        ''' </summary>
        WinPlaner = 300
        ''' <summary>
        ''' Projekt Stundennachweis
        ''' </summary>
        ProjektStundenNachweis = 301

        ''' <summary>
        ''' WinArchiv
        ''' </summary>
        WinArchiv = 400

        ''' <summary>
        ''' Finanzbuchhaltung
        ''' </summary>
        WinOpos = 500
        ''' <summary>
        ''' Budgetplanung
        ''' </summary>
        Budgetplanung = 501
        ''' <summary>
        ''' DATEV
        ''' </summary>
        DATEV = 502
        ''' <summary>
        ''' SIMBA
        ''' </summary>
        SIMBA = 503
        ''' <summary>
        ''' ProfiBuchen
        ''' </summary>
        ProfiBuchen = 504
        ''' <summary>
        ''' Pelsaria
        ''' </summary>
        Pelsaria = 505
        ''' <summary>
        ''' Rechnungsprüfung
        ''' </summary>
        Rechnungspruefung = 506
        ''' <summary>
        ''' WinJournal
        ''' </summary>
        WinJournal = 600

        ''' <summary>
        ''' WinMemo
        ''' </summary>
        WinMemo = 700
        ''' <summary>
        ''' WordMakro
        ''' </summary>
        WordMakro = 800
        ''' <summary>
        ''' WinTelefonie
        ''' </summary>
        WinTelefonie = 900

        ''' <summary>
        ''' WinFotoPlus
        ''' </summary>
        WinFotoPlus = 1000

        ''' <summary>
        ''' WinControl
        ''' </summary>
        WinControl = 1100

        ''' <summary>
        ''' WinMail
        ''' </summary>
        WinMail = 1200
        ''' <summary>
        ''' WinMailPro
        ''' </summary>
        WinMailPro = 1201

        ''' <summary>
        ''' WinBarcode
        ''' </summary>
        WinBarcode = 1300

        ''' <summary>
        ''' WinTelefonie-Plus
        ''' </summary>
        WinTelefoniePlus = 1400

        ''' <summary>
        ''' WinArchiv-DMS
        ''' </summary>
        WinArchivDMS = 1500

        ''' <summary>
        ''' WinGALLENEX
        ''' </summary>
        WinGALLENEX = 1600
    End Enum
End Namespace

Namespace Common.VB.Classes.Geocoding
    ''' <summary>
    ''' Interface zum Laden dynamischer Geocoder
    ''' </summary>
    Public Interface IGeocoderFactory

        ''' <summary>
        ''' Liefert eine Instanz der Geocoder Klasse mit der angegebenen Landeskennzahl,
        ''' </summary>
        ''' <param name="pstrNKZ">Landeskennzahl, für die der Geocoder instanziiert werden soll</param>
        ''' <param name="pstrPLZ">Postleitzahl (derzeit unbenutzt)</param>
        Function CreateGeocoder(pstrNKZ As String,
      Optional pstrPLZ As String = "") As Global.Geocoding.IGeocoder

    End Interface

End Namespace

Namespace Common.VB.Classes.Transactions
    ''' <summary>
    '''  Kapselt ein System.Transaction.TransactionScope und ermöglicht die Injektion in DI Container.
    ''' </summary>
    Public Interface ITransactionScope
        Inherits IDisposable

        ''' <summary>
        ''' Wird aufgerufen, um die Transaktion abzuschließen.
        ''' </summary>
        Sub Complete()

    End Interface

End Namespace

Namespace Common.VB.Classes.WeatherForecast
    ''' <summary>
    ''' Forecast source used by WeatherForecastService. ForecastDaysCount gives the number of days a
    ''' forecast covers, and a position is passed as latitude and longitude.
    ''' </summary>
    Public Interface IWeatherForecastProvider
        ''' <summary>
        ''' Liefert die Anzahl der Tage, für die eine Vorhersage gemacht wird.
        ''' </summary>
        ReadOnly Property ForecastDaysCount As Integer

        ''' <summary>
        ''' Liefert eine Vorhersage zur übergebenen geographischen Position
        ''' </summary>
        Function GetWeatherForecastAsync(ByVal pdblLat As Double, pdblLng As Double) As Task(Of WeatherForecastResult)
    End Interface
End Namespace

Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' VorMaske-Adressgruppe
    ''' </summary>
    Public Enum EnumAdressgruppe
        ''' <summary>
        ''' 0 is the default of an uninitialized field, so an unset address group reads as Manuell.
        ''' </summary>
        Manuell = 0
        Kunde = 1
        Lieferant = 2
        Architekt = 3
        Interessent = 4
        Sonstige = 5
    End Enum

    ''' <summary>
    ''' VorMaske-Bereich
    ''' </summary>
    Public Enum EnumBereich
        ''' <summary>
        ''' 0 is the default of an uninitialized field, so an unset area reads as Projekt.
        ''' </summary>
        Projekt = 0
        ProjektPositionen = 1
        Reparatur = 2
        ArtikelLeistungen = 3
        Tagesplanung = 4
    End Enum

    ''' <summary>
    ''' VorMaske-Bezug
    ''' </summary>
    Public Enum EnumBezug
        ''' <summary>
        ''' 0 is the default of an uninitialized field, so an unset reference reads as Projekt.
        ''' </summary>
        Projekt = 0  ' 0
        Reparatur = 1  ' 1
        Artikel = 2  ' 2
        Leistung = 3  ' 3
        Firma = 4  ' 4
    End Enum

    ''' <summary>
    ''' Position-Art
    ''' </summary>
    Public Enum EnumPosArt
        ''' <summary>
        ''' The values are not consecutive, so an integer that falls in a gap converts without error
        ''' to a value that names no member. 0 stands for an empty position.
        ''' </summary>
        POSITION_LEER = 0
        POSITION_ARTIKEL = 65
        POSITION_BAUSTEIN = 66
        POSITION_DATUM = 68
        POSITION_GEWERK = 71
        POSITION_HAUPTPOSITION = 72
        POSITION_INFO = 73
        POSITION_KURZTEXT = 75
        POSITION_LEISTUNG = 76
        POSITION_MANUELL = 77
        POSITION_NACHTRAG = 78
        POSITION_LOS = 79
        POSITION_PLATZ = 80
        POSITION_SUMME = 83
        POSITION_TITEL = 84
        POSITION_UMBRUCH = 85
        POSITION_ZUSCHLAG = 90
    End Enum

    ''' <summary>
    ''' Adressgruppe, HName1VornameVorNachname, IstReparatur and KundenNr are read-only here, so
    ''' code working through this interface cannot set them.
    ''' </summary>
    Public Interface IVormaske

        Property AbnahmeAm As Date?
        ReadOnly Property Adressgruppe As EnumAdressgruppe
        Property AngebotAdresse As String
        Property Angebotsabgabe As Date?
        Property ArbAufDruckDatum As Date?
        Property Auftragseingang As Date?
        Property AusführungGeplantBis As Date?
        Property AusführungGeplantVon As Date?
        Property AusführungIstBis As Date?
        Property AusführungIstVon As Date?
        Property AuszuführendeArbeiten As String
        Property AutoNr As Boolean
        Property BAdresse As String
        Property BAdresseOhneTel As String
        Property BDatum As Date?
        Property Bemerkung As String
        Property Bestellzeichen As String
        Property Bezeichnung As String
        Property BName As String
        Property BNr As String
        Property BTelefon As String
        Property EDatum As Date?
        Property EName As String
        Property Endwert As Double
        Property Fahrtpauschale As Boolean
        Property GutschriftNr As String
        Property HAnrede As String
        Property HFax As String
        Property HName1 As String
        ReadOnly Property HName1VornameVorNachname As String
        Property HName2 As String
        Property HName3 As String
        Property HName4 As String
        Property HNr As String
        Property HOrt As String
        Property HPLZ As String
        Property HStraße As String
        ReadOnly Property IstReparatur As Boolean
        Property IstSynchronisiert As Boolean
        ReadOnly Property KundenNr As String
        Property LBed As String
        Property LetztenPreisVerwenden As Boolean
        Property Material As String
        Property MWSt As Double
        Property PosErhöhen As String
        Property PosStart As String
        Property PrjRepNr As String
        Property Projektart As String
        Property RechnungsAdresse As String
        Property RechnungsDatum As Date?
        Property RechnungsNr As String
        Property RecordNr As Integer
        Property Rundung As Integer
        Property Sachbearbeiter As String
        Property Status As String
        Property Suchbegriff As String
        Property Synchronisierung As Boolean
        Property Technischer_Leiter As String
        Property TitelErhöhen As String
        Property TitelStart As String
        Property Volumen As Double
        Property Werbezeilen1 As Boolean
        Property Werbezeilen2 As Boolean
        Property Wetterabhängig As Integer
        Property Wiedervorlage As Date?
        Property ZBedFrist As Integer
        Property ZBedSkonto As Double
        Property ZBedSkontoZeit As Integer
        Property ZBedText As String
        Property Zeit As String
        Property Zuschlagsfrist As Date?
    End Interface

End Namespace

Namespace Common.VB.Interfaces
    ''' <summary>
    ''' Schnittstelle für einen Setting-Provider
    ''' </summary>
    Public Interface ISettings
        ''' <summary>
        ''' Liest die Einstellungen mit dem angegebenen Namen und Abschnitt
        ''' </summary>
        ''' <param name="pstrSection">Name des Abschnitts</param>
        ''' <param name="pstrProperty">Einstellungs-Name</param>
        ''' <param name="pDataType">Ziel-Datentyp</param>
        ''' <returns>Boxed-Einstellungswert</returns>
        Function ReadSetting(pstrSection As String,
      pstrProperty As String,
      pDataType As Type) As Object

        ''' <summary>
        ''' Schreibt einen Einstellungswert
        ''' </summary>
        ''' <param name="pstrSection">Abschnittsname</param>
        ''' <param name="pstrProperty">Einstellungsname</param>
        ''' <param name="pValue">Boxed-Einstellungswert</param>
        Sub WriteSetting(pstrSection As String,
      pstrProperty As String,
      pValue As Object)

    End Interface

    Public Interface IViewStateManagerClient

        ReadOnly Property VSM As Common.VB.Classes.ViewStateManager.ViewStateManager

    End Interface

End Namespace

''' <summary>
''' My-Namespace für Projekt-Settings-Dialog
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.8.1.0"),
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Synchronized wraps the instance so that access from several threads is serialized. All
    ''' callers share this one object through Default.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

    ''' <summary>
    ''' Always returns the same shared instance created above.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
End Class
