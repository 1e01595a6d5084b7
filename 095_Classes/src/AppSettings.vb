' Holds application-wide state as shared properties that any view model can read: company and
' database settings, date ranges for the cost and project analyses, and cached lists from the
' repositories. Most list getters load on first read through Application.DataAccess, show a
' MessageBox when the repository returns a message, and cache either the result or an empty
' object; later reads return the cache. Init sets most cached values back to Nothing so that the
' next read loads them again. Feiertage and ArbeitstageBundesland are built from Adresse and the
' KostenanalyseStart/KostenanalyseEnde range, so those must be set before the first read. The BWA
' getter is the longest path: it makes sure a row exists for each recent month, reloads, keeps the
' newest rows and computes labour hours and an hour-weighted mean billing rate for each month.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports System.Windows
Imports Classes.DataClasses

''' <summary>
''' All state is Shared. An instance exists only to meet the INotifyPropertyChanged contract, and
''' none of the shared setters raise PropertyChanged, so bindings are not told when these values
''' change.
''' </summary>
Public Class AppSettings
    Implements INotifyPropertyChanged

#Region "Inits"

#Region "Declarations"


    Public Const UrlaubsTageDefault As Integer = 30
    Public Const ArbeitszeitDefault As Double = 8
    Public Const ProjektNrStandard As String = "99999999"
    ''' <summary>
    ''' This limit is used twice: for how many months, counting back from the current one, the BWA
    ''' getter checks and fills in, and for how many BWA entries are kept after the descending sort.
    ''' </summary>
    Public Const BWAMaxItems As Integer = 12

    ''' <summary>
    ''' Values start at 1, so ProjektArtenAuswertung is 2. A variable of this type that was never
    ''' assigned holds 0, which is not a member.
    ''' </summary>
    Public Enum ProjektAuswertungModus
        ProjektAuswertung = 1
        ProjektArtenAuswertung
    End Enum

    'Diese Datenwerte bleiben über die gesamte Laufzeit erhalten und können von allen Viewmodels aus angesrochen werden.

    Public Shared Property DemoModus As Boolean?
        Get
            ' The getter never returns Nothing. An unset value becomes False and is stored, so
            ' assigning Nothing later only turns into False again on the next read.
            If IsNothing(_DemoModus) Then
                _DemoModus = False
            End If
            Return _DemoModus
        End Get
        Set(value As Boolean?)
            _DemoModus = value
        End Set
    End Property
    Private Shared _DemoModus As Boolean?

    Private Shared _VelvelorPathServer As String = Nothing
    Public Shared ReadOnly Property VelvelorPathServer() As String
        Get
            ' The value is read from the registry once and cached. The property has no setter and
            ' Init does not touch the field, so a changed registry value is only picked up when
            ' the process starts again.
            If IsNothing(_VelvelorPathServer) Then
                _VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor", True)
                ' A missing value becomes an empty string. This keeps the cache from being
                ' Nothing, so the registry is not queried on every read.
                If _VelvelorPathServer Is Nothing Then _VelvelorPathServer = ""
                ' TrimEnd removes every trailing backslash, so callers can append a separator and
                ' a file name without getting a double backslash.
                _VelvelorPathServer = _VelvelorPathServer.TrimEnd("\"c)
            End If
            Return AppSettings._VelvelorPathServer
        End Get
    End Property

    ''' <summary>
    ''' Clears cached state so each lazy getter reloads on its next read. Date and Integer
    ''' properties receive their type defaults: Date.MinValue and 0. DemoModus, the database
    ''' settings, Lohndaten, Projektartenauswertung, Rechnungen and the Projektauswertung date range
    ''' are not touched and keep their values.
    ''' </summary>
    Public Shared Sub Init()
        AppSettings.KostenanalyseStart = Nothing
        AppSettings.KostenanalyseEnde = Nothing
        AppSettings.FirmenNr = Nothing
        AppSettings.Firmen = Nothing
        AppSettings.Kalenderjahr = Nothing
        AppSettings.AnzahlMitarbeiterZeitraum = Nothing
        AppSettings.AnzahlArbeitstageKalenderjahr = Nothing
        AppSettings.AnzahlFeiertageZeitraum = Nothing
        AppSettings.ModulSelect = Nothing
        AppSettings.Mitarbeiter = Nothing
        AppSettings.Adresse = Nothing
        ' Feiertage and ArbeitstageBundesland are rebuilt from Adresse and the Kostenanalyse range
        ' on their next read. Clearing them together with those inputs keeps the cached lists
        ' matched to the current company and period.
        AppSettings.Feiertage = Nothing
        AppSettings.ArbeitstageBundesland = Nothing
        AppSettings.FehlzeitenKalenderjahr = Nothing
        AppSettings.Jahresauswertung = Nothing
        AppSettings.FehlzeitenKalenderjahr = Nothing
        AppSettings.ProjekteAktuell = Nothing
        AppSettings.StundenLohnwerte = Nothing
        AppSettings.StundenProjektergebnis = Nothing
        ' Clearing BWA makes the next read run the month fill-in and every rate calculation
        ' against the database again.
        AppSettings.BWA = Nothing
        AppSettings.BauleiterVelvelor = Nothing
        AppSettings.ProjektartVelvelor = Nothing
        AppSettings.Lohnarten = Nothing

        'wird beim nächsten Abruf auf jeden Fall neu gefüllt.
        AppSettings.Projektauswertung = Nothing
        AppSettings.ProjekteAkt = Nothing
        AppSettings.AuftragBestand = Nothing
    End Sub
#End Region

#Region "StammDaten"

    ' Allgemeine Firmendaten

    Public Shared Property FirmenNr As Integer
    Public Shared Property Firmen As List(Of Velvelor_Firma)

    ''' <summary>
    ''' The connection settings are plain holders that start as Undefined and Nothing. Init leaves
    ''' them alone, so a reset keeps the connection details.
    ''' </summary>
    Public Shared Property DBType As DataAccess.EnumDBType = DataAccess.EnumDBType.Undefined
    Public Shared Property SQLServer As String
    Public Shared Property SQLUser As String
    Public Shared Property SQLPassword As String


    ' Kostenanalyse StartDatum und EndeDatum (wird auch für die Anzeige der Krankheitstage und Urlaubstage verwendet
    Public Shared Property KostenanalyseStart As Date
    Public Shared Property KostenanalyseEnde As Date

    ' Projektauswertung StartDatum und EndeDatum (wird auch für die Anzeige der Projekte verwendet
    Public Shared Property ProjektauswertungStart As Date
    Public Shared Property ProjektauswertungEnde As Date


    ' Kalenderjahr
    Public Shared Property Kalenderjahr As Integer

    ' Anzahl von Mitarbeitern im ausgewählten Freistellungszeitraum 
    Public Shared Property AnzahlMitarbeiterZeitraum As Integer

    ' Anzahl an Arbeitstagen je Kalenderjahr 
    Public Shared Property AnzahlArbeitstageKalenderjahr As Integer

    ' Anzahl von Feiertagen im ausgewählten Kalenderjahr (1. Tag bis letzter Tag im Jahr)
    Public Shared Property AnzahlFeiertageZeitraum As Integer


    ' Modul (Module-Items sind:: 1 = Kosten-Analyse, 2 = Projektauswertung nach Projekt, 3 = Projektauswertung nach Projektart )
    Public Shared Property ModulSelect As Integer

    ''' <summary>
    ''' Raises PropertyChanged for this instance. The shared properties below do not call it.
    ''' </summary>
    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Loads the employee master list on first read. Application.DataAccess must be ready before
    ''' then, because every repository in this class is built on it. On an error message the text is
    ''' shown and an empty list is cached, so the failed query is not retried until the property is
    ''' set to Nothing, for example by Init.
    ''' </summary>
    Public Shared Property Mitarbeiter As List(Of MitarbStammdaten)
        Get
            If IsNothing(_Mitarbeiter) Then
                Dim msg As String = String.Empty
                Dim repo As New MitarbStammdatenRepository(Application.DataAccess)
                Dim dataItemList = repo.GetList(msg)
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der Mitarbeiter-Daten...", MessageBoxButton.OK, MessageBoxImage.Error)
                    _Mitarbeiter = New List(Of MitarbStammdaten)()
                Else
                    _Mitarbeiter = dataItemList
                End If
            End If
            Return _Mitarbeiter
        End Get
        Set(ByVal value As List(Of MitarbStammdaten))
            _Mitarbeiter = value
        End Set
    End Property
    Private Shared _Mitarbeiter As List(Of MitarbStammdaten)

    ''' <summary>
    ''' Follows the same load-and-cache rule as Mitarbeiter. Init never clears this list, so it
    ''' keeps its first load until a caller assigns Nothing.
    ''' </summary>
    Public Shared Property Lohndaten As List(Of MitarbLohndaten)
        Get
            If IsNothing(_Lohndaten) Then
                Dim msg As String = String.Empty
                Dim repo As New MitarbLohndatenRepository(Application.DataAccess)
                Dim dataItemList = repo.GetList(msg)
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der Mitarbeiter-Lohndaten...", MessageBoxButton.OK, MessageBoxImage.Error)
                    _Lohndaten = New List(Of MitarbLohndaten)()
                Else
                    _Lohndaten = dataItemList
                End If
            End If
            Return _Lohndaten
        End Get
        Set(ByVal value As List(Of MitarbLohndaten))
            _Lohndaten = value
        End Set
    End Property
    Private Shared _Lohndaten As List(Of MitarbLohndaten)

    ''' <summary>
    ''' Loaded through the shared Nachka_Lohnart.GetLohnarten call rather than through a repository.
    ''' The BWA calculation searches this list by RecordNr to decide which booked hours to skip.
    ''' </summary>
    Public Shared Property Lohnarten As List(Of Nachka_Lohnart)
        Get
            If IsNothing(_Lohnarten) Then
                Dim msg As String = String.Empty
                Dim dataItemList = Nachka_Lohnart.GetLohnarten(Application.DataAccess)
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Error)
                    _Lohnarten = New List(Of Nachka_Lohnart)()
                Else
                    _Lohnarten = dataItemList
                End If
            End If
            Return _Lohnarten
        End Get
        Set(ByVal value As List(Of Nachka_Lohnart))
            _Lohnarten = value
        End Set
    End Property
    Private Shared _Lohnarten As List(Of Nachka_Lohnart)

    ''' <summary>
    ''' Loads the single company address record. On an error message a new, empty FirmenAdresse is
    ''' cached, so Feiertage and ArbeitstageBundesland still receive an object to read rather than
    ''' Nothing.
    ''' </summary>
    Public Shared Property Adresse As FirmenAdresse
        Get
            If IsNothing(_Adresse) Then
                Dim repo As New FirmenAdresseRepository(Application.DataAccess)
                Dim msg As String = ""
                Dim dataItemList = repo.Get(msg)
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der Firmen-Adresse aus der Datenbank...", MessageBoxButton.OK, MessageBoxImage.Error)
                    _Adresse = New FirmenAdresse()
                Else
                    _Adresse = dataItemList
                End If
            End If
            Return _Adresse
        End Get
        Set(value As FirmenAdresse)
            _Adresse = value
        End Set
    End Property
    Private Shared _Adresse As FirmenAdresse

    ''' <summary>
    ''' This has no getter logic and holds whatever was last assigned.
    ''' </summary>
    Public Shared Property Projektauswertung As List(Of DataClasses.Projektauswertung)

    ''' <summary>
    ''' When nothing has been assigned, this falls back to the fixed sample rows from
    ''' DummyDataProjektartenauswertung. Init does not clear it, so an assigned list survives a
    ''' reset.
    ''' </summary>
    Public Shared Property Projektartenauswertung As List(Of DataClasses.Projektauswertung)
        Get
            If IsNothing(_Projektartenauswertung) Then
                _Projektartenauswertung = DummyDataProjektartenauswertung()
            End If
            Return _Projektartenauswertung
        End Get
        Set(value As List(Of DataClasses.Projektauswertung))
            _Projektartenauswertung = value
        End Set
    End Property
    Private Shared _Projektartenauswertung As List(Of DataClasses.Projektauswertung)
    Public Shared Property ProjekteAkt As List(Of DataClasses.Projektauswertung)

    Public Shared Property AuftragBestand As List(Of DataClasses.AuftragBestand)


    ''' <summary>
    ''' Builds the BWA month list on first read. Beyond loading rows, the getter writes computed
    ''' hours, rates and info texts into each BWA object, so callers receive enriched objects and
    ''' not raw database rows.
    ''' </summary>
    Public Shared Property BWA As List(Of BWA)
        Get
            If IsNothing(_BWA) Then

                'Initialisiert die letzen 12 Monate
                Dim msg As String = String.Empty

                Dim repoBWA As New BWARepository(Application.DataAccess)

                Dim dataItemList = repoBWA.GetList(msg)

                ' The loop starts at day 1 of the current month, so each step back lands exactly
                ' one calendar month earlier. Example: in March the loop checks March, February,
                ' January and so on, back to April of the previous year.
                Dim BaseDatum As New DateTime(DateAndTime.DatePart(DateInterval.Year, Date.Today),
                                              DateAndTime.DatePart(DateInterval.Month, Date.Today),
                                              1)

                Dim Changed As Boolean = False

                Dim BWAMonat As BWA

                ' Each of the last BWAMaxItems months, including the current one, is looked up in
                ' the loaded list. Any month the database lacks is inserted with IsChecked set and
                ' every amount at zero.
                For counter As Integer = 1 To BWAMaxItems

                    Dim Jahr As Integer = DateAndTime.DatePart(DateInterval.Year, BaseDatum)
                    Dim Monat As Integer = DateAndTime.DatePart(DateInterval.Month, BaseDatum)


                    If IsNothing(dataItemList.Find(Function(fc) fc.Jahr = Jahr And fc.Monat = Monat)) Then
                        'wird noch nicht gefunden in der DB und wird angelegt.
                        BWAMonat = New BWA With {
                            .IsChecked = True,
                            .Monat = Monat,
                            .Jahr = Jahr,
                            .Erloese = 0,
                            .Material = 0,
                            .Fremdleistung = 0,
                            .Maschinenkosten = 0,
                            .Gesamtkosten = 0,
                            .NeutralAufwand = 0,
                            .NeutralErtrag = 0,
                            .SonstigeErloese = 0,
                            .KalkKosten = 0,
                            .ProduktivStunden = 0
                        }
                        Dim insertMsg As String = String.Empty
                        ' A failed insert is only shown to the user. Changed is still set, so the
                        ' list is reloaded either way.
                        repoBWA.Insert(BWAMonat, insertMsg)
                        If Not String.IsNullOrEmpty(insertMsg) Then
                            MessageBox.Show(insertMsg, "Fehler beim Anlegen der BWA-Daten...", MessageBoxButton.OK, MessageBoxImage.Error)
                        End If
                        Changed = True
                    End If

                    BaseDatum = DateAdd(DateInterval.Month, -1, BaseDatum)

                Next

                If Changed Then
                    'da Daten neu angelegt werden (Monatswerte) muss folgerichtig die Liste neu geladen werden.
                    dataItemList = repoBWA.GetList(msg)
                End If


                ' msg holds the result of the most recent GetList call. On an error an empty list
                ' is cached and all of the enrichment below is skipped.
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der BWA-Daten...", MessageBoxButton.OK, MessageBoxImage.Error)
                    _BWA = New List(Of BWA)()
                Else
                    _BWA = dataItemList

                    ' beschränkt jetzt die Anzahl der Monate auf den Topseller.
                    _BWA.Sort(AddressOf SortBWADescending)

                    ' After the descending sort, index 0 is the newest month, so GetRange keeps
                    ' the newest BWAMaxItems rows. Older rows stay in the database but are dropped
                    ' from the cache.
                    If _BWA.Count > BWAMaxItems Then
                        _BWA = _BWA.GetRange(0, BWAMaxItems)
                    End If


                    'Ergänzt die Produktivstunden.

                    For Each BWAUpdate In _BWA

                        ' A fresh list for each month collects one entry per combination of
                        ' project number and Reparatur flag.
                        BWAUpdate.ListCalcParaStdVerSatz = New List(Of CalcParaStdVerSatz)

                        'Filtern der Projekte nach RechnungDatum im BWA Monat

                        Dim Parameters As New Dictionary(Of String, Object)

                        'Where({Where-Expression}  And Not PrjNr = @PrjNrStdProjekte)
                        Dim WhereExpr As String = " where (Datum >= @DatumVon And Datum <= @DatumBis and PrjNr <> @PrjNrStdProjekte)"

                        ' The query covers the whole calendar month, from day 1 to one month later
                        ' minus one day. Example: Monat 4 gives 1 to 30 April, and February's
                        ' length follows from the date arithmetic.
                        Dim DatumMonatVon As Date = New Date(BWAUpdate.Jahr, BWAUpdate.Monat, 1)
                        Dim DatumMonatBis As Date = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, DatumMonatVon))

                        ' The dictionary keys match the placeholder names in WhereExpr without
                        ' their @ prefix.
                        Parameters.Add("DatumVon", DatumMonatVon)
                        Parameters.Add("DatumBis", DatumMonatBis)
                        Parameters.Add("PrjNrStdProjekte", AppSettings.ProjektNrStandard)

                        Dim LohnwerteList As List(Of Nachka_Lohnwert) =
                            Nachka_Lohnwert.GetLohnwerte(Application.DataAccess, WhereExpr, Parameters, "TblLW")

                        ' A month with no Lohnwerte gets only an explanatory text and keeps an
                        ' empty project list. That leads to Lohnwerte 0 and a mean rate of 0
                        ' further down.
                        If LohnwerteList.Count > 0 Then

                            'runterrechnen der allgemeinen Lohnwerte auf die einzelnen Projekt-Nummern
                            For Each LohnwertDetail In LohnwerteList

                                Dim PrjNr As String = LohnwertDetail.PrjNr

                                Dim Reparatur As Boolean = LohnwertDetail.Reparatur

                                Dim LohnWert As Double

                                LohnWert = 0
                                Dim PosCounter As Integer = 0
                                ' StundenListe and LohnartRecNrListe are read in parallel.
                                ' PosCounter advances for every entry, including zero hours, so
                                ' the same index in both lists always refers to the same slot.
                                For Each Stunden In LohnwertDetail.StundenListe
                                    If Stunden > 0 Then
                                        Dim NoCalc As Boolean = False
                                        ' Hours count unless their Lohnart is found and flagged
                                        ' StundenNichtRechnen. A record number of 0, or one
                                        ' missing from Lohnarten, still counts. Example: hours 4,
                                        ' 2 and 3 with only the middle Lohnart flagged give a
                                        ' LohnWert of 7.
                                        If LohnwertDetail.LohnartRecNrListe(PosCounter) > 0 Then

                                            ' Prüfen ob Lohnart gefunden wird:
                                            Dim LohnartLoc As Nachka_Lohnart = Lohnarten.Find(Function(fc) fc.RecordNr = LohnwertDetail.LohnartRecNrListe(PosCounter))

                                            If Not IsNothing(LohnartLoc) Then
                                                ' Stundensatz (Verrechnungssatz) aus Lohn-Datensatz übernehmen.
                                                If LohnartLoc.StundenNichtRechnen Then 'Nur die Lohnarten addieren bei denen die labrechnende Lohngruppe angewandt werden muss.
                                                    NoCalc = True
                                                End If
                                            End If
                                        End If
                                        If NoCalc = False Then
                                            LohnWert += Stunden
                                        End If
                                    End If
                                    PosCounter += 1
                                Next

                                ' Entries are keyed by PrjNr and Reparatur together. A project
                                ' with both repair and non-repair bookings therefore yields two
                                ' entries, each summing its own hours.
                                Dim CalcParaVerLohn As CalcParaStdVerSatz = BWAUpdate.ListCalcParaStdVerSatz.Find(Function(fc) fc.PrjNr = PrjNr And
                                                fc.Reparatur = Reparatur)

                                If IsNothing(CalcParaVerLohn) Then
                                    BWAUpdate.ListCalcParaStdVerSatz.Add(New CalcParaStdVerSatz With {.PrjNr = PrjNr,
                                                                                                        .Reparatur = Reparatur,
                                                                                                        .Lohnwert = LohnWert})
                                Else
                                    CalcParaVerLohn.Lohnwert += LohnWert
                                End If

                            Next

                            Dim Info As String = String.Empty
                            ' The info text names at most 20 projects. From the 21st on, a single
                            ' closing line replaces the rest and the loop stops.
                            If BWAUpdate.ListCalcParaStdVerSatz.Count > 0 Then
                                Dim Counter As Integer = 0

                                Info = "Lohnwerte (Nachkalkulation): " & BWAUpdate.MonatDisplay & vbNewLine

                                For Each item In BWAUpdate.ListCalcParaStdVerSatz
                                    Counter += 1
                                    If Counter > 20 Then
                                        Info &= "und weitere Projekte..." & vbNewLine
                                        Exit For
                                    End If

                                    Info &= "Projekt: " & item.PrjNr & "  ==>  " & item.Lohnwert.ToString("0.00") & " Std." & vbNewLine

                                Next
                            End If
                            BWAUpdate.LohnwerteDetailInfo = Info

                        Else
                            BWAUpdate.LohnwerteDetailInfo = "keine Lohnwerte (Nachkalkulation) im: " & BWAUpdate.MonatDisplay & vbNewLine
                        End If

                        'Nun werden noch die entsprechenden Verrechnungssätze für die Projekte ermittelt.
                        'und daraufhin der mittlere Verrechnungssatz festgestellt:
                        BWAUpdate.Lohnwerte = Math.Round(BWAUpdate.ListCalcParaStdVerSatz.Sum(Function(fc) fc.Lohnwert), 2)

                        ' For each entry, the billed hourly rate comes from the project's default
                        ' wage group, and the project's actual hours are fetched.
                        For Each calcPara As CalcParaStdVerSatz In BWAUpdate.ListCalcParaStdVerSatz
                            Dim repoLohnKalkProjekt As New LohnKalkProjektRepository(Application.DataAccess)
                            Dim msgLohn As String = String.Empty
                            Dim LohnKalkProjekt = repoLohnKalkProjekt.GetDefaultLohngruppeByPrjNr(calcPara.PrjNr, msgLohn)
                            If Not String.IsNullOrEmpty(msgLohn) Then
                                MessageBox.Show(msgLohn, "Fehler beim Laden der Lohngruppe...", MessageBoxButton.OK, MessageBoxImage.Error)
                            End If
                            If Not IsNothing(LohnKalkProjekt) Then
                                ' The surcharges compound: Gemeinkosten applies to BezLohn, and
                                ' Gewinn applies to that result. Example: BezLohn 20, Gemeinkosten
                                ' 50 and Gewinn 10 give 20 + 10 = 30, then 30 + 3 = 33.
                                Dim tmpVerLohn As Double = LohnKalkProjekt.BezLohn
                                tmpVerLohn += tmpVerLohn / 100 * LohnKalkProjekt.Gemeinkosten
                                tmpVerLohn += tmpVerLohn / 100 * LohnKalkProjekt.Gewinn
                                calcPara.VerLohn = Math.Round(tmpVerLohn, 2)
                            Else
                                ' Without a wage group the rate is 0. That entry's hours still
                                ' count in the divisor but add nothing to the weighted sum, which
                                ' pulls the mean down.
                                calcPara.VerLohn = 0
                            End If


                            Dim Projektergebnissliste As List(Of Projektergebnis) = Nothing
                            Dim repoIst As New ProjektergebnisRepository(Application.DataAccess)

                            Dim prjNrList As New List(Of String)
                            prjNrList.Add(calcPara.PrjNr)
                            Projektergebnissliste = repoIst.GetByPrjNrList(prjNrList, msg)
                            Dim ist_StdProjekt As Double = 0
                            ' Ist_StdProjekt stays 0 when a message is set or the result is
                            ' Nothing. Otherwise the first returned row supplies the value.
                            If String.IsNullOrEmpty(msg) AndAlso Not IsNothing(Projektergebnissliste) Then
                                'Berechnen der Ist-Werte:
                                ist_StdProjekt = Projektergebnissliste.Item(0).Ist_StdProjekt
                            End If
                            calcPara.Ist_StdProjekt = ist_StdProjekt
                        Next


                        'Ermitteln des mittleren Verrechnungssatzes:
                        Dim Info2 As String = String.Empty
                        Dim MittlererVerrechnungsSatz As Double = 0
                        Dim StundenVerrGes As Double

                        ' This is the same total as Lohnwerte above, and it serves as the divisor
                        ' of the hour-weighted mean.
                        StundenVerrGes = Math.Round(BWAUpdate.ListCalcParaStdVerSatz.Sum(Function(fc) fc.Lohnwert), 2)

                        For Each calcPara As CalcParaStdVerSatz In BWAUpdate.ListCalcParaStdVerSatz

                            Info2 &= "Projekt: " & calcPara.PrjNr & ", Lohnwerte (Nachkalk.): " & calcPara.Lohnwert.ToString("0.00") &
                                    " Std. ,verrechneter Lohn (Velvelor): " & calcPara.VerLohn.ToString("0.00") & " €" & vbNewLine

                            ' Each rate is weighted by its hours. Example: 10 h at 33 and 30 h at
                            ' 40 give (330 + 1200) / 40 = 38.25.
                            MittlererVerrechnungsSatz += calcPara.Lohnwert * calcPara.VerLohn
                        Next

                        ' A zero total sets the mean to 0 and avoids dividing by zero. This
                        ' happens with no entries, or when every hour was skipped; in the second
                        ' case the info text lists the projects without a formula line.
                        If StundenVerrGes > 0 Then
                            BWAUpdate.StundenVerrechnungssatzMittel = Math.Round(MittlererVerrechnungsSatz / StundenVerrGes, 2)

                            Info2 &= vbNewLine & "mittlerer Stunden-Verrechnungssatz = " _
                                & MittlererVerrechnungsSatz.ToString("0.00") & " / " _
                                & StundenVerrGes.ToString("0.00") & " = "
                            Info2 &= BWAUpdate.StundenVerrechnungssatzMittel.ToString("0.00") & " €"

                        Else
                            BWAUpdate.StundenVerrechnungssatzMittel = 0
                        End If


                        ' Info2 is still empty only when the month has no entries at all.
                        If Info2 = String.Empty Then
                            Info2 = "es liegen keine Projekte zur Auswertung vor."
                        End If
                        BWAUpdate.StundenVerrechnungssatzMittelDetailInfo = Info2

                        ' Kalkulation Produktivstunden und Kalk_Kosten finden im Smart-Datenmodell statt, nach Auswahl.


                    Next


                End If

            End If

            Return _BWA

        End Get
        Set(value As List(Of BWA))
            _BWA = value
        End Set
    End Property
    Private Shared _BWA As List(Of BWA)

    ''' <summary>
    ''' Comparison for List.Sort that puts newer months first. Both CompareTo results are negated,
    ''' and Monat decides only when Jahr is equal. Example: January of one year sorts ahead of
    ''' December of the year before.
    ''' </summary>
    Public Shared Function SortBWADescending(ByVal item1 As BWA, ByVal item2 As BWA) As Integer

        'hier ist eine absteigende Sortierung gefordert.
        'Deshalb ist das zu sortierende item1 stets als kleineres Element
        'zu vergleichen.

        Dim SortValue As Integer = -item1.Jahr.CompareTo(item2.Jahr)

        If SortValue = 0 Then
            SortValue = -item1.Monat.CompareTo(item2.Monat)
        End If

        Return SortValue
    End Function

    ''' <summary>
    ''' Computed rather than loaded from a repository: holidays for the Adresse location between
    ''' KostenanalyseStart and KostenanalyseEnde. The first read also triggers the Adresse load. A
    ''' later change of the date range is not seen until this cache is set to Nothing.
    ''' </summary>
    Public Shared Property Feiertage As List(Of Feiertag)
        Get
            If IsNothing(_Feiertage) Then
                _Feiertage = Feiertag.GetFeiertageZeitraum(Adresse.NKZ, Adresse.Bundesland, Adresse.PLZ, KostenanalyseStart, KostenanalyseEnde, True)
            End If
            Return _Feiertage
        End Get
        Set(value As List(Of Feiertag))
            _Feiertage = value
        End Set
    End Property
    Private Shared _Feiertage As List(Of Feiertag)
    ''' <summary>
    ''' Has the same dependency as Feiertage, on Adresse.Bundesland and the Kostenanalyse range, and
    ''' the same need to be cleared when either changes.
    ''' </summary>
    Public Shared Property ArbeitstageBundesland As List(Of Arbeitstage)
        Get
            If IsNothing(_ArbeitstageBundesland) Then
                _ArbeitstageBundesland = Arbeitstage.GetArbeitstage(Adresse.Bundesland, KostenanalyseStart, KostenanalyseEnde)
            End If
            Return _ArbeitstageBundesland
        End Get
        Set(value As List(Of Arbeitstage))
            _ArbeitstageBundesland = value
        End Set
    End Property
    Private Shared _ArbeitstageBundesland As List(Of Arbeitstage)

    ''' <summary>
    ''' Plain holder with no loading logic. Init clears it, along with FehlzeitenKalenderjahr and
    ''' ProjekteAktuell.
    ''' </summary>
    Public Shared Property Jahresauswertung As List(Of Jahresauswertung)


    Public Shared Property FehlzeitenKalenderjahr As List(Of Plan_Projektdaten)

    Public Shared Property ProjekteAktuell As List(Of DataClasses.PrjVormaske)

    ''' <summary>
    ''' Distinct Sachbearbeiter values from the project records, with an entry "alle Bauleiter..."
    ''' inserted at index 0, so real values start at index 1. The insert sits inside the Nothing
    ''' check, so repeated reads do not add it again.
    ''' </summary>
    Public Shared Property BauleiterVelvelor As List(Of String)
        Get
            If IsNothing(_BauleiterVelvelor) Then
                Dim msg As String = String.Empty
                Dim repo As New DataClasses.PrjVormaskeRepository(Application.DataAccess)
                _BauleiterVelvelor = repo.GetVormaskeDistinctField("Sachbearbeiter", msg)
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der Bauleiter...", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                _BauleiterVelvelor.Insert(0, "alle Bauleiter...")
            End If

            Return _BauleiterVelvelor
        End Get
        Set(value As List(Of String))
            _BauleiterVelvelor = value
        End Set
    End Property
    Private Shared _BauleiterVelvelor As List(Of String)

    ''' <summary>
    ''' Works like BauleiterVelvelor but for the Projektart field, with "alle Projektarten..." at
    ''' index 0.
    ''' </summary>
    Public Shared Property ProjektartVelvelor As List(Of String)
        Get
            If IsNothing(_ProjektartVelvelor) Then
                Dim msg As String = String.Empty
                Dim repo As New DataClasses.PrjVormaskeRepository(Application.DataAccess)
                _ProjektartVelvelor = repo.GetVormaskeDistinctField("Projektart", msg)
                If Not String.IsNullOrEmpty(msg) Then
                    MessageBox.Show(msg, "Fehler beim Laden der Projektarten...", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
                _ProjektartVelvelor.Insert(0, "alle Projektarten...")
            End If

            Return _ProjektartVelvelor
        End Get
        Set(value As List(Of String))
            _ProjektartVelvelor = value
        End Set
    End Property
    Private Shared _ProjektartVelvelor As List(Of String)

    ''' <summary>
    ''' Plain holder that Init does not clear.
    ''' </summary>
    Public Shared Property Rechnungen As List(Of RechausRechnungen)

    ''' <summary>
    ''' Plain values. Init resets both to 0.
    ''' </summary>
    Public Shared Property StundenLohnwerte As Double
    Public Shared Property StundenProjektergebnis As Double

#End Region

#Region "Dummydata"

    ''' <summary>
    ''' Each call builds a new list of fixed sample rows, so callers may change it without affecting
    ''' later calls. Two rows share the same PrjNr, so code keyed on PrjNr has to accept duplicates.
    ''' </summary>
    Public Shared Function DummyDataProjektauswertung() As List(Of DataClasses.Projektauswertung)
        Dim list As New List(Of DataClasses.Projektauswertung)
        With list
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "17120038", .Suchbegriff = "Müller, Sanierung Flachdach, Schillerstr. 12", .StundenPlan = 5230, .StundenIst = 5869, .KostenKalk = 55255, .NachKaErbracht = 42386, .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "17120041", .Suchbegriff = "Schneider Neubau, Horstring 14", .StundenPlan = 3984, .StundenIst = 3799, .KostenKalk = 165346, .NachKaErbracht = 195244, .Bemerkung = "zunächst falsche Solarpanles montiert"})
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "18010008", .Suchbegriff = "Schmidt Sanierung Fassade, Goethestr. 122a", .StundenPlan = 5230, .StundenIst = 5869, .KostenKalk = 55255, .NachKaErbracht = 42386, .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "17120038", .Suchbegriff = "Müller Sanierung Flachdach, Schillerstr. 12", .StundenPlan = 4722, .StundenIst = 4815, .KostenKalk = 29345, .NachKaErbracht = 23154, .Bemerkung = "Unterbrechung wg. Eisbildung"})
        End With
        Return list
    End Function

    ''' <summary>
    ''' Fixed sample rows for each Projektart, returned by the Projektartenauswertung getter when no
    ''' real list has been assigned.
    ''' </summary>
    Public Shared Function DummyDataProjektartenauswertung() As List(Of DataClasses.Projektauswertung)
        Dim list As New List(Of DataClasses.Projektauswertung)
        With list
            .Add(New DataClasses.Projektauswertung With {.Projektart = "Flachdach Flüssig",
                             .StundenPlan = 420, .StundenIst = 345,
                             .KostenKalk = 55255, .Erbracht = 42386,
                             .Berechnet = 32235, .Bezahlt = 30114, .RechnungLetzte = New Date(2017, 12, 4),
                             .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.Projektart = "Flachdach Bitumen",
             .StundenPlan = 430, .StundenIst = 511,
             .KostenKalk = 115742, .Erbracht = 136671,
             .Berechnet = 31164, .Bezahlt = 28163, .RechnungLetzte = New Date(2017, 11, 14),
             .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.Projektart = "Steildach",
             .StundenPlan = 276, .StundenIst = 0,
             .KostenKalk = 29345, .Erbracht = 23154,
             .Berechnet = 0, .Bezahlt = 0, .RechnungLetzte = New Date(2018, 1, 16),
             .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.Projektart = "Reparaturen",
             .StundenPlan = 404, .StundenIst = 114,
             .KostenKalk = 12145, .Erbracht = 10599,
             .Berechnet = 0, .Bezahlt = 0, .RechnungLetzte = New Date(2018, 2, 6),
             .Bemerkung = String.Empty})
        End With
        Return list
    End Function

    ''' <summary>
    ''' Sample rows with the same figures as the Projektart samples but keyed by PrjNr. One PrjNr
    ''' appears twice.
    ''' </summary>
    Public Shared Function DummyDataProjekteAktuell() As List(Of DataClasses.Projektauswertung)

        Dim list As New List(Of DataClasses.Projektauswertung)
        With list
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "17120038", .Suchbegriff = "Müller, Sanierung Flachdach, Schillerstr. 12",
                                             .StundenPlan = 420, .StundenIst = 345,
                                             .KostenKalk = 55255, .Erbracht = 42386,
                                             .Berechnet = 32235, .Bezahlt = 30114, .RechnungLetzte = New Date(2017, 12, 4),
                                             .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "17120041", .Suchbegriff = "Schneider Neubau, Horstring 14",
                                             .StundenPlan = 430, .StundenIst = 511,
                                             .KostenKalk = 115742, .Erbracht = 136671,
                                             .Berechnet = 31164, .Bezahlt = 28163, .RechnungLetzte = New Date(2017, 11, 14),
                                             .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "18010008", .Suchbegriff = "Schmidt Sanierung Fassade, Goethestr. 122a",
                                             .StundenPlan = 276, .StundenIst = 0,
                                             .KostenKalk = 29345, .Erbracht = 23154,
                                             .Berechnet = 0, .Bezahlt = 0, .RechnungLetzte = New Date(2018, 1, 16),
                                             .Bemerkung = String.Empty})
            .Add(New DataClasses.Projektauswertung With {.PrjNr = "17120038", .Suchbegriff = "Müller Sanierung Flachdach, Schillerstr. 12",
                                             .StundenPlan = 404, .StundenIst = 114,
                                             .KostenKalk = 12145, .Erbracht = 10599,
                                             .Berechnet = 0, .Bezahlt = 0, .RechnungLetzte = New Date(2018, 2, 6),
                                             .Bemerkung = String.Empty})
        End With
        Return list
    End Function

    ''' <summary>
    ''' Sample AuftragBestand rows, each with an order sum and target hours. A new list is built on
    ''' every call.
    ''' </summary>
    Public Shared Function DummyDataAuftragBestand() As List(Of DataClasses.AuftragBestand)

        Dim list As New List(Of DataClasses.AuftragBestand)
        With list
            .Add(New DataClasses.AuftragBestand With {.PrjNr = "18010031", .Suchbegriff = "Eduard Spranger Gymnasium LD",
                                             .SummeAuftrag = 200967, .StundenSoll = 2800})
            .Add(New DataClasses.AuftragBestand With {.PrjNr = "18010033", .Suchbegriff = "Technologie-Zentrum LU",
                                             .SummeAuftrag = 92235, .StundenSoll = 1640})
            .Add(New DataClasses.AuftragBestand With {.PrjNr = "18010041", .Suchbegriff = "Postbank LU",
                                             .SummeAuftrag = 29589, .StundenSoll = 930})
        End With
        Return list
    End Function
#End Region

    ''' <summary>
    ''' Instance event required by INotifyPropertyChanged. In this class only OnPropertyChanged
    ''' raises it.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
#End Region


End Class
