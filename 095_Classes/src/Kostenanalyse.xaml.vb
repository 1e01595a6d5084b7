' Shows a cost analysis for a chosen span of whole months: target, absence and productive hours
' per month, billed versus booked hours on completed projects, and a monthly BWA table with a
' chart. The user picks start and end months. ClearContent then resets the view and enables OK
' only for a valid range. OK runs GetData, which stores every computed figure in
' Classes.AppSettings, and then SetItemSource, which reads those figures back into labels, grids
' and the chart, so GetData has to run before SetItemSource(False). RefreshData, raised through
' Main.SetKostenanalyseData, fills a default range and runs the same steps, and
' Main.MandantenWechsel clears the display.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Telerik.Charting
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ChartView

''' <summary>
''' The class keeps no fields of its own. Every value passed between GetData, SetItemSource and the
''' info dialog lives in Classes.AppSettings, so results stay there until the next GetData
''' overwrites them.
''' </summary>
Public Class Kostenanalyse

    Public Sub New()
        InitializeComponent()
        ' WPF formats bound values with en-US by default. Taking the language from the current
        ' culture makes numbers and dates in bindings follow the user's regional settings.
        Me.Language = XmlLanguage.GetLanguage(Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
    End Sub

    ''' <summary>
    ''' Loads first and displays second, because SetItemSource(False) only reads what GetData left
    ''' in AppSettings. GetData can return early without throwing (no invoices, a load error), and
    ''' SetItemSource still runs then, showing whatever AppSettings holds at that moment.
    ''' </summary>
    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs)
        Try
            GetData()
            SetItemSource(False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list each time the drop-down opens, so it reflects the ProjekteAktuell set by
    ''' the last GetData. Nothing means no analysis has run yet. An empty list, as set after a
    ''' project load error, gives the header with a count of 0 and no project lines.
    ''' </summary>
    Private Sub Event_raddrpProjektinfo_DropDownOpening(sender As Object, e As RoutedEventArgs)
        Try
            With radlstProjektInfos
                .Items.Clear()
                If IsNothing(Classes.AppSettings.ProjekteAktuell) Then
                    .Items.Add("es werden keine Projekte ausgewertet.")
                Else
                    .Items.Add("Insgesamt werden " & Classes.AppSettings.ProjekteAktuell.Count.ToString & " Projekte ausgewertet:")
                    ' Running number shown before each project, starting at 1 for the first entry.
                    Dim intZaehler As Integer = 0
                    For Each prj As Classes.DataClasses.PrjVormaske In Classes.AppSettings.ProjekteAktuell
                        intZaehler += 1
                        .Items.Add(intZaehler.ToString & ". Prj-Nr.: " & prj.PrjRepNr & " (" & prj.Suchbegriff & "), Kunde: " & prj.HName1)
                    Next
                End If
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Loaded can fire more than once for the same control, for example when it leaves and
    ''' re-enters the visual tree. Removing before adding keeps exactly one RefreshData
    ''' subscription, so one event does not load the data twice.
    ''' </summary>
    Private Sub Event_Kostenanalyse_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()
            RemoveHandler Main.SetKostenanalyseData, AddressOf RefreshData
            AddHandler Main.SetKostenanalyseData, AddressOf RefreshData
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for both pickers. The start is snapped to day 1 of the chosen month and the
    ''' end to the last day of its month, so the range always covers whole months; the month loops
    ''' in GetData and SetItemSource rely on that. The label shows the month as MM-yyyy.
    ''' </summary>
    Private Sub Event_raddtpStartEnde_DropDownClosed(sender As Object, e As RoutedEventArgs) Handles raddtpStart.DropDownClosed, raddtpEnde.DropDownClosed
        Try
            Dim datAuswahl As Date? = CType(sender, RadDateTimePicker).SelectedDate
            If Not IsNothing(datAuswahl) Then
                If sender Is raddtpStart Then
                    ' For example, picking the 17th of any month sets the start to the 1st of that
                    ' same month.
                    raddtpStart.SelectedValue = New Date(DatePart(DateInterval.Year, datAuswahl.Value), DatePart(DateInterval.Month, datAuswahl.Value), 1)
                    lblStart.Content = DatePart(DateInterval.Month, datAuswahl.Value).ToString("00") & "-" & DatePart(DateInterval.Year, datAuswahl.Value).ToString
                ElseIf sender Is raddtpEnde Then
                    ' Walks forward one day at a time until the month changes, then steps back one
                    ' day. Picking the 10th of a 30-day month stops the loop on the 1st of the
                    ' next month and sets the end to the 30th. Leap years need no special case
                    ' because the calendar decides where the month ends.
                    Dim datEnde As Date = datAuswahl.Value
                    Do While DatePart(DateInterval.Month, datEnde) = DatePart(DateInterval.Month, datAuswahl.Value)
                        datEnde = DateAdd(DateInterval.Day, 1, datEnde)
                    Loop
                    raddtpEnde.SelectedValue = DateAdd(DateInterval.Day, -1, datEnde)
                    lblEnde.Content = DatePart(DateInterval.Month, datAuswahl.Value).ToString("00") & "-" & DatePart(DateInterval.Year, datAuswahl.Value).ToString
                End If
                ' Any change of range makes the shown results stale, so they are cleared and OK is
                ' re-evaluated before the header shows the new span.
                ClearContent()
                SetHeaderErtragBerechnungStunden()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The month labels act as buttons that open their picker; the DropDownClosed handler above
    ''' then applies the choice.
    ''' </summary>
    Private Sub Event_lblStartEnde_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles lblStart.MouseLeftButtonDown, lblEnde.MouseLeftButtonDown
        Try
            If sender Is lblStart Then
                raddtpStart.IsDropDownOpen = True
            ElseIf sender Is lblEnde Then
                raddtpEnde.IsDropDownOpen = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by a button inside a BWA row whose Tag carries that row's MonatDisplay text. The row
    ''' is looked up by that text in the grid's current ItemsSource, which SetItemSource fills with
    ''' a List(Of BWA).
    ''' </summary>
    Private Sub Event_radbtnInfoStdUeberschuss_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is RadButton Then
                Dim objBWA As Classes.DataClasses.BWA = CType(radgrdBWA.ItemsSource, List(Of Classes.DataClasses.BWA)).Find(Function(fc) fc.MonatDisplay = CType(sender, RadButton).Tag.ToString)
                If Not IsNothing(objBWA) Then
                    ' SetItemSource gives every month a list, empty rather than Nothing, so Count
                    ' can be read here. A month without completed projects shows a hint instead of
                    ' an empty dialog.
                    If objBWA.StdUeberschussberechnungList.Count = 0 Then
                        MessageBox.Show("Im " & objBWA.MonatDisplay & " wurden keine Projekte abgeschlossen" & vbCrLf & "(Rechnung bzw. Schlußrechnung gedruckt).", "prüfe Rechnungsausgangsbuch...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                    ' The dialog receives the month's per-project list and its average hourly rate
                    ' before it opens modally.
                    Dim dlgUeberschuss As New UeberschussStunden
                    dlgUeberschuss.lblHeader.Content = "folgende Projekte wurden im " & objBWA.MonatDisplay & " abgerechnet:"
                    dlgUeberschuss.radgrdUeberschußStd.ItemsSource = objBWA.StdUeberschussberechnungList
                    dlgUeberschuss.StundenVerrechnungssatzMittel = objBWA.StundenVerrechnungssatzMittel
                    dlgUeberschuss.Title = "Berechnung der Überschuss-Stunden/Betrag für: " & objBWA.MonatDisplay
                    dlgUeberschuss.ShowDialog()
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Disables OK and the project info first, so both stay off unless the checks below pass.
    ''' Results are cleared only when both dates are set. The buttons are enabled only when the end
    ''' is not before the start; an equal start and end still counts as valid.
    ''' </summary>
    Private Sub ClearContent()
        Try
            radbtnOK.IsEnabled = False
            raddrpProjektinfo.IsEnabled = False
            If Not IsNothing(raddtpStart.SelectedValue) AndAlso Not IsNothing(raddtpEnde.SelectedValue) Then
                SetItemSource(True)
                If raddtpEnde.SelectedDate >= raddtpStart.SelectedDate Then
                    radbtnOK.IsEnabled = True
                    raddrpProjektinfo.IsEnabled = True
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to Main.SetKostenanalyseData. It fills a default range only in demo mode or while no
    ''' start has been chosen, so a range the user picked is kept and the event then does nothing.
    ''' The default covers the three whole months before the current one.
    ''' </summary>
    Private Sub RefreshData(sender As Object, e As EventArgs)
        Try
            If Classes.AppSettings.DemoModus Or IsNothing(raddtpStart.SelectedValue) Then
                ' This is the last day of the previous month: with today in month M, it is the
                ' final day of M-1.
                raddtpEnde.SelectedValue = DateTimeFunctions.GetDatumLetzterTagMonat(DateAdd(DateInterval.Month, -1, Date.Today))
                lblEnde.Content = DatePart(DateInterval.Month, raddtpEnde.SelectedValue.Value).ToString("00") & "-" & DatePart(DateInterval.Year, raddtpEnde.SelectedValue.Value).ToString
                ' Going three months back from today and snapping to day 1 gives the first day of
                ' M-3. With the end above, the span is exactly M-3 through M-1, three passes of
                ' every month loop.
                Dim datStart As Date = DateAdd(DateInterval.Month, -3, Date.Today)
                raddtpStart.SelectedValue = New Date(DatePart(DateInterval.Year, datStart), DatePart(DateInterval.Month, datStart), 1)
                lblStart.Content = DatePart(DateInterval.Month, raddtpStart.SelectedValue.Value).ToString("00") & "-" & DatePart(DateInterval.Year, raddtpStart.SelectedValue.Value).ToString
                GetData()
                SetItemSource(False)
                SetHeaderErtragBerechnungStunden()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The buttons stay disabled until a valid range exists (see ClearContent). Both pickers offer
    ''' dates from 1989 to the end of the current year, so later years cannot be chosen.
    ''' </summary>
    Private Sub InitControls()
        Try
            radbtnOK.IsEnabled = False
            raddrpProjektinfo.IsEnabled = False
            raddtpStart.DisplayDateStart = New Date(1989, 1, 1)
            raddtpStart.DisplayDateEnd = New Date(DatePart(DateInterval.Year, Date.Today), 12, 31)
            raddtpEnde.DisplayDateStart = New Date(1989, 1, 1)
            raddtpEnde.DisplayDateEnd = New Date(DatePart(DateInterval.Year, Date.Today), 12, 31)
            ' Uses the same remove-then-add pattern as the Loaded handler, keeping one Initialize
            ' subscription however often InitControls runs. On a client change the view is only
            ' cleared.
            RemoveHandler Main.MandantenWechsel, AddressOf Initialize
            AddHandler Main.MandantenWechsel, AddressOf Initialize
            SetHeaderErtragBerechnungStunden()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Writes nothing until both dates exist, so at startup the header keeps the content it was
    ''' created with.
    ''' </summary>
    Private Sub SetHeaderErtragBerechnungStunden()
        Try
            If Not IsNothing(raddtpStart.SelectedValue) AndAlso Not IsNothing(raddtpEnde.SelectedValue) Then
                lblErtragBerechnungStunden.Content = "Ertragsberechnung (aus geleisteten Stunden) für den Zeitraum: " & Convert.ToDateTime(raddtpStart.SelectedValue).ToString("dd.MM.yy") & "-" & Convert.ToDateTime(raddtpEnde.SelectedValue).ToString("dd.MM.yy") & " (Quelle: BWA)"
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for Main.MandantenWechsel. It clears every result so figures of the previous client
    ''' do not stay on screen, and it does not reload anything.
    ''' </summary>
    Private Sub Initialize(sender As Object, e As EventArgs)
        SetItemSource(True)
    End Sub

    ''' <summary>
    ''' Computes all figures for the range and stores them in AppSettings for SetItemSource. These
    ''' are the average head count, the per-month Jahresauswertung rows, planner absences, the
    ''' invoices of the range, their projects, the hours booked on them (Lohnwerte) and their actual
    ''' project hours (Projektergebnis). Demo mode hands off to GetDataDemo. The early returns leave
    ''' all later AppSettings values from the previous run in place.
    ''' </summary>
    Private Sub GetData()
        Dim strFehler As String = String.Empty
        Try
            If Classes.AppSettings.DemoModus Then
                GetDataDemo()
                Exit Sub
            End If

            ' The range is stored first because the queries below, SetItemSource and
            ' GetUeberschussGutStunden all read it back from AppSettings rather than from the
            ' pickers. ClearContent keeps OK disabled while a picker is empty, so .Value has a
            ' date here when called from OK.
            Classes.AppSettings.KostenanalyseStart = raddtpStart.SelectedValue.Value
            Classes.AppSettings.KostenanalyseEnde = raddtpEnde.SelectedValue.Value

            Dim intSummeMitarbeiter As Integer = 0
            Dim intAnzahlMitarbeiter As Integer = 0
            ' Counts employees per month and averages over the months. The start is day 1 and the
            ' end the last day of a month, so the loop runs once per month: a start in month A and
            ' an end in month C give three passes.
            Dim datMonat As Date = Classes.AppSettings.KostenanalyseStart
            Dim intAnzahlMonate As Integer = 0
            Dim strToolTip As String = "Berechnung Anzahl Mitarbeiter:" & vbCrLf & "Kriterien: Aktiv, Ein- und Austrittsdatum und Status (keine Angestellten)" & vbCrLf
            Do While datMonat < Classes.AppSettings.KostenanalyseEnde
                intAnzahlMonate += 1
                intAnzahlMitarbeiter = 0
                For Each ma As Classes.DataClasses.MitarbStammdaten In Classes.AppSettings.Mitarbeiter
                    ' An employee counts for a month when active, not left before the month's
                    ' first day, entered before the next month's first day, and with a Status
                    ' other than 3 or 4. Someone entering on the 20th counts for that whole month.
                    If ma.Aktiv Then
                        If ma.DatumAustritt < datMonat Then Continue For
                        If ma.DatumEintritt >= DateAdd(DateInterval.Month, 1, datMonat) Then Continue For
                        If ma.Status <> 3 AndAlso ma.Status <> 4 Then
                            intAnzahlMitarbeiter += 1
                        End If
                    End If
                Next
                strToolTip = strToolTip & "Monat " & DatePart(DateInterval.Month, datMonat).ToString("00") & "-" & DatePart(DateInterval.Year, datMonat).ToString & " = " & intAnzahlMitarbeiter.ToString & " aktive Mitarbeiter" & vbCrLf
                intSummeMitarbeiter += intAnzahlMitarbeiter
                datMonat = DateAdd(DateInterval.Month, 1, datMonat)
            Loop
            Dim intDurchschnitt As Integer = 0
            If intAnzahlMonate > 0 Then
                ' The / operator yields a Double, and CInt rounds halves to even. A total of 31
                ' over 2 months is 15.5 and becomes 16, and 33 over 2 is 16.5 and also becomes 16.
                ' Zero months leaves the average at 0.
                intDurchschnitt = CInt(intSummeMitarbeiter / intAnzahlMonate)
            End If
            strToolTip = strToolTip & vbCrLf & "Durchschnitt: " & intDurchschnitt.ToString & " Mitarbeiter"
            ' The tooltip lists each month's count and then the average. The average is what
            ' SetItemSource shows and what the target hours below multiply by.
            RadToolTipService.SetToolTipContent(lblJahresauswertungMitarbeiterAnzahl, strToolTip)
            Classes.AppSettings.AnzahlMitarbeiterZeitraum = intDurchschnitt

            Classes.AppSettings.Feiertage = Nothing
            Classes.AppSettings.AnzahlFeiertageZeitraum = Classes.AppSettings.Feiertage.Count

            Dim enmBundesland As Bundesland.EnumBundesland = CType(Classes.AppSettings.Adresse.Bundesland, Bundesland.EnumBundesland)
            ' Builds one Jahresauswertung row per entry of ArbeitstageBundesland. Target hours are
            ' working days times 8 times the average head count, so 21 days with 15 people give 21
            ' x 8 x 15 = 2520. Absence and productive hours start at 0 and are filled in
            ' SetItemSource.
            Dim lstJahresauswertung As New List(Of Classes.Jahresauswertung)
            Classes.AppSettings.ArbeitstageBundesland = Nothing
            For Each tage As Arbeitstage In Classes.AppSettings.ArbeitstageBundesland
                Dim ja As New Classes.Jahresauswertung
                ja.Monat = tage.Monat
                ja.Jahr = tage.Jahr
                ja.MonatName = Space(2) & DateTimeFunctions.GetMonatName(tage.Monat, False) & Space(2) & tage.Jahr.ToString
                ja.Arbeitstage = tage.AnzahlArbeitstage
                ja.StundenFehlzeit = 0
                ja.StundenProduktiv = 0
                ja.StundenSoll = tage.AnzahlArbeitstage * 8.0 * Classes.AppSettings.AnzahlMitarbeiterZeitraum
                ja.ToolTipArbeitstage = tage.AnzahlArbeitstage.ToString & " Arbeitstage im " & ja.MonatName.ToString.Trim & " " & vbCrLf & "Bundesland: " & Bundesland.GetBundeslandBezeichnung(enmBundesland)
                ja.ToolTipStundenSoll = "Anzahl Arbeitstage (" & tage.Monat.ToString & "-" & tage.Jahr.ToString & ") x Anzahl Mitarbeiter  x Arbeitszeit (Tag)" & vbCrLf & "[" & tage.AnzahlArbeitstage.ToString & " x " & Classes.AppSettings.AnzahlMitarbeiterZeitraum.ToString & " x " & (8.0).ToString("0.00") & "]"
                lstJahresauswertung.Add(ja)
            Next
            Classes.AppSettings.Jahresauswertung = lstJahresauswertung

            Dim dicParameter As New Dictionary(Of String, Object)
            Dim strWhere As String = String.Empty
            ' Absence entries come from the planner only on SQL databases where both named tables
            ' exist. The filter keeps rows in the range with project number 99999999, Typ 0 and
            ' Dauer 3, and SetItemSource counts each row as 8 hours. Other database types get an
            ' empty list. On SQL with a table missing, the previous list stays in place.
            If Application.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                If Application.DataAccess.GetTableExists("Plan", "Projektdaten") AndAlso Application.DataAccess.GetTableExists("Plan_BZP", "ProjekteStandard") Then
                    dicParameter.Clear()
                    Application.DataAccess.GetFullTableName("Plan", "Projektdaten")
                    strWhere = " WHERE (Datum >= @ZeitraumStart AND Datum <= @ZeitraumEnde) AND (PrjNr = @StdPrjNr) AND (Typ = @Typ) AND (Dauer = @Dauer)"
                    dicParameter.Add("ZeitraumStart", Classes.AppSettings.KostenanalyseStart)
                    dicParameter.Add("ZeitraumEnde", Classes.AppSettings.KostenanalyseEnde)
                    dicParameter.Add("StdPrjNr", "99999999")
                    dicParameter.Add("Typ", 0)
                    dicParameter.Add("Dauer", 3)
                    Classes.AppSettings.FehlzeitenKalenderjahr = Classes.DataClasses.Plan_Projektdaten.GetProjektdaten(Application.DataAccess, strWhere, dicParameter, "TblPrjDaten", False)
                End If
            Else
                Classes.AppSettings.FehlzeitenKalenderjahr = New List(Of Classes.DataClasses.Plan_Projektdaten)
            End If

            strFehler = String.Empty
            dicParameter.Clear()
            ' Loads every invoice dated in the range. The repository reports failure through
            ' strFehler instead of throwing, so strFehler is checked before the list is used.
            Dim repRechnungen As New Classes.DataClasses.RechausRechnungenRepository(Application.DataAccess)
            Dim lstRechnungen As List(Of Classes.DataClasses.RechausRechnungen) = repRechnungen.GetByDatum(Classes.AppSettings.KostenanalyseStart, Classes.AppSettings.KostenanalyseEnde, strFehler, Nothing)
            If Not String.IsNullOrEmpty(strFehler) Then
                MessageBox.Show("Fehler beim Laden der Rechnungen." & vbCrLf & strFehler, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
            Classes.AppSettings.Rechnungen = New List(Of Classes.DataClasses.RechausRechnungen)
            ' Keeps only entries whose Rechnungsart contains the text Rechnung; String.Contains
            ' matches ordinally and case-sensitively. With none left there is nothing to evaluate,
            ' and the method stops before touching the project and hour figures.
            For Each rechnung As Classes.DataClasses.RechausRechnungen In lstRechnungen
                If rechnung.Rechnungsart.Contains("Rechnung") Then
                    Classes.AppSettings.Rechnungen.Add(rechnung)
                End If
            Next
            If Classes.AppSettings.Rechnungen.Count = 0 Then
                MessageBox.Show("im Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("dd.MM.yy") & " - " & Classes.AppSettings.KostenanalyseEnde.ToString("dd.MM.yy") & " wurden keine Projekte abgeschlossen.", "Prüfe Projekte im Rechnungsausgangsbuch...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            strFehler = String.Empty
            dicParameter.Clear()
            Dim repProjekte As New Classes.DataClasses.PrjVormaskeRepository(Application.DataAccess)
            Dim lstStatus As New List(Of String)
            lstStatus.Add("%Rechnung gedruckt%")
            lstStatus.Add("%Schlußechnung gedruckt%")
            ' Only kept invoices whose RepPrj is not R contribute project numbers. The repository
            ' then further restricts these numbers to projects whose status matches one of the two
            ' wildcard patterns.
            Dim lstPrjNr As List(Of String) = Classes.AppSettings.Rechnungen.Where(Function(r) r.RepPrj <> "R").Select(Function(r) r.RepPrjNr).ToList
            Dim lstProjekte As List(Of Classes.DataClasses.PrjVormaske) = repProjekte.GetListByStatus(lstStatus, strFehler, lstPrjNr)
            ' On a load error ProjekteAktuell becomes an empty list, so the info drop-down and the
            ' project-result loop below still have a list to work on.
            If Not String.IsNullOrEmpty(strFehler) Then
                MessageBox.Show("Fehler beim Laden der Projekt-Daten." & vbCrLf & strFehler, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Classes.AppSettings.ProjekteAktuell = New List(Of Classes.DataClasses.PrjVormaske)
            Else
                Classes.AppSettings.ProjekteAktuell = lstProjekte
            End If

            ' No projects means no booked hours. Otherwise the query takes booked-hour rows in the
            ' range, excludes number 99999999, and is limited to the found projects through one
            ' numbered parameter each.
            If lstProjekte.Count = 0 Then
                Classes.AppSettings.StundenLohnwerte = 0
            Else
                dicParameter.Clear()
                strWhere = " where (Datum >= @DatumVon And Datum <= @DatumBis and PrjNr <> @PrjNrStdProjekte)"
                dicParameter.Add("DatumVon", Classes.AppSettings.KostenanalyseStart)
                dicParameter.Add("DatumBis", Classes.AppSettings.KostenanalyseEnde)
                dicParameter.Add("PrjNrStdProjekte", "99999999")
                ' Every OR term is appended with a trailing " or ", and Substring drops those last
                ' 4 characters before the bracket closes. Two projects yield " and (PrjNr =
                ' @PrjNr1 or PrjNr = @PrjNr2)", and the numbers travel as parameters rather than
                ' as text in the clause.
                strWhere &= " and ("
                Dim intPrj As Integer = 0
                For Each prj As Classes.DataClasses.PrjVormaske In lstProjekte
                    intPrj += 1
                    strWhere = strWhere & "PrjNr = @PrjNr" & intPrj.ToString & " or "
                    dicParameter.Add("PrjNr" & intPrj.ToString, prj.PrjRepNr)
                Next
                strWhere = strWhere.Substring(0, strWhere.Length - 4) & ")"
                Dim lstLohnwerte As List(Of Classes.DataClasses.Nachka_Lohnwert) = Classes.DataClasses.Nachka_Lohnwert.GetLohnwerte(Application.DataAccess, strWhere, dicParameter, "TblLW")
                Dim dblStunden As Double = 0
                ' StundenListe and LohnartRecNrListe are read in parallel by position, with
                ' intIndex tracking the position. Only positive hours count. An entry is skipped
                ' when its wage type number is positive, is found in AppSettings.Lohnarten and is
                ' flagged StundenNichtRechnen. An unknown or zero wage type number still counts.
                For Each lohnwert As Classes.DataClasses.Nachka_Lohnwert In lstLohnwerte
                    Dim intIndex As Integer = 0
                    For Each dblStd As Double In lohnwert.StundenListe
                        If dblStd > 0 Then
                            Dim bolNichtRechnen As Boolean = False
                            If lohnwert.LohnartRecNrListe(intIndex) > 0 Then
                                Dim lohnart As Classes.DataClasses.Nachka_Lohnart = Classes.AppSettings.Lohnarten.Find(Function(fc) fc.RecordNr = lohnwert.LohnartRecNrListe(intIndex))
                                If Not IsNothing(lohnart) AndAlso lohnart.StundenNichtRechnen Then
                                    bolNichtRechnen = True
                                End If
                            End If
                            If Not bolNichtRechnen Then
                                dblStunden += dblStd
                            End If
                        End If
                        intIndex += 1
                    Next
                Next
                ' Convert.ToInt32 rounds halves to even, so 1234.5 booked hours are stored as 1234
                ' and 1235.5 as 1236.
                Classes.AppSettings.StundenLohnwerte = Convert.ToInt32(dblStunden)
            End If

            strFehler = Nothing
            Dim dblIstStunden As Double = 0
            ' Adds up the actual project hours of each current project, using only the first
            ' result row per project. A load error shows a message for that project, and the loop
            ' goes on with the rest.
            For Each prj As Classes.DataClasses.PrjVormaske In Classes.AppSettings.ProjekteAktuell
                Dim lstErgebnis As List(Of Classes.DataClasses.Projektergebnis) = Nothing
                Dim repErgebnis As New Classes.DataClasses.ProjektergebnisRepository(Application.DataAccess)
                Dim lstNr As New List(Of String)
                lstNr.Add(prj.PrjRepNr)
                lstErgebnis = repErgebnis.GetByPrjNrList(lstNr, strFehler)
                If String.IsNullOrEmpty(strFehler) AndAlso Not IsNothing(lstErgebnis) Then
                    dblIstStunden += lstErgebnis(0).Ist_StdProjekt
                ElseIf Not String.IsNullOrEmpty(strFehler) Then
                    MessageBox.Show("Fehler beim Laden des Projektergebnisses." & vbCrLf & strFehler, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            Next
            Classes.AppSettings.StundenProjektergebnis = Convert.ToInt32(dblIstStunden)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Demo counterpart of GetData. It fills the same AppSettings figures from fixed ratios instead
    ''' of the database, using 15 employees and an empty absence list.
    ''' </summary>
    Private Sub GetDataDemo()
        Try
            Classes.AppSettings.KostenanalyseStart = raddtpStart.SelectedValue.Value
            Classes.AppSettings.KostenanalyseEnde = raddtpEnde.SelectedValue.Value

            Dim intMitarbeiter As Integer = 15
            Dim strToolTip As String = "Durchschnitt: " & intMitarbeiter.ToString & " Mitarbeiter"
            RadToolTipService.SetToolTipContent(lblJahresauswertungMitarbeiterAnzahl, strToolTip)
            Classes.AppSettings.AnzahlMitarbeiterZeitraum = intMitarbeiter

            Classes.AppSettings.Feiertage = Nothing
            Classes.AppSettings.AnzahlFeiertageZeitraum = Classes.AppSettings.Feiertage.Count

            Dim enmBundesland As Bundesland.EnumBundesland = CType(Classes.AppSettings.Adresse.Bundesland, Bundesland.EnumBundesland)
            Dim lstJahresauswertung As New List(Of Classes.Jahresauswertung)
            Classes.AppSettings.ArbeitstageBundesland = Nothing
            For Each tage As Arbeitstage In Classes.AppSettings.ArbeitstageBundesland
                Dim ja As New Classes.Jahresauswertung
                ja.Monat = tage.Monat
                ja.Jahr = tage.Jahr
                ja.MonatName = Space(2) & DateTimeFunctions.GetMonatName(tage.Monat, False) & Space(2) & tage.Jahr.ToString
                ja.Arbeitstage = tage.AnzahlArbeitstage
                ja.StundenProduktiv = 0
                ja.StundenSoll = tage.AnzahlArbeitstage * 8.0 * Classes.AppSettings.AnzahlMitarbeiterZeitraum
                ja.StundenFehlzeit = 0
                ja.ToolTipArbeitstage = tage.AnzahlArbeitstage.ToString & " Arbeitstage im " & ja.MonatName.ToString.Trim & " " & vbCrLf & "Bundesland: " & Bundesland.GetBundeslandBezeichnung(enmBundesland)
                ja.ToolTipStundenSoll = "Anzahl Arbeitstage (" & tage.Monat.ToString & "-" & tage.Jahr.ToString & ") x Anzahl Mitarbeiter  x Arbeitszeit (Tag)" & vbCrLf & "[" & tage.AnzahlArbeitstage.ToString & " x " & Classes.AppSettings.AnzahlMitarbeiterZeitraum.ToString & " x " & (8.0).ToString("0.00") & "]"
                lstJahresauswertung.Add(ja)
            Next
            Classes.AppSettings.Jahresauswertung = lstJahresauswertung

            ' Absences are set to 8% of the target hours per month. SetItemSource keeps them in
            ' demo mode, because it zeroes a month without planner entries only outside demo mode.
            ' Billed hours are 110% of the total target and booked hours 95% of that: a total of
            ' 7560 gives 8316 and 7900.2, before any conversion the AppSettings properties apply.
            Classes.AppSettings.Jahresauswertung.ForEach(Sub(fc) fc.StundenFehlzeit = fc.StundenSoll * 0.08)
            Classes.AppSettings.FehlzeitenKalenderjahr = New List(Of Classes.DataClasses.Plan_Projektdaten)
            Classes.AppSettings.StundenProjektergebnis = Classes.AppSettings.Jahresauswertung.Sum(Function(fc) fc.StundenSoll) * 1.1
            Classes.AppSettings.StundenLohnwerte = Classes.AppSettings.StundenProjektergebnis * 0.95
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Pushes the AppSettings figures from GetData into the view. With pbolNoBinding True it
    ''' instead clears every label, tooltip and grid and hides the chart. The False path also
    ''' finishes the per-month rows (absence and productive hours) and builds the BWA rows. It must
    ''' therefore run after GetData or GetDataDemo and before the BWA info dialog is used.
    ''' </summary>
    Public Sub SetItemSource(Optional pbolNoBinding As Boolean = False)
        Try
            With lblJahresauswertungMitarbeiterAnzahl
                If pbolNoBinding Then
                    .Content = String.Empty
                    .ToolTip = Nothing
                Else
                    .Content = Classes.AppSettings.AnzahlMitarbeiterZeitraum
                End If
            End With

            With lblJahresauswertungArbeitstage
                If pbolNoBinding Then
                    .Content = String.Empty
                    .ToolTip = Nothing
                Else
                    ' An empty working-day list still goes on after the notice: the sum becomes 0,
                    ' and the tooltip holds only its header and total.
                    Dim lstArbeitstage As List(Of Arbeitstage) = Classes.AppSettings.ArbeitstageBundesland
                    If lstArbeitstage.Count = 0 Then
                        MessageBox.Show("Für das Jahr: " & Classes.AppSettings.Kalenderjahr.ToString & " wurden noch keine Arbeitstage definiert!", "prüfe Definition der Arbeitstage...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                    ' For example, three months with 20, 21 and 22 working days show 63 here, and
                    ' the tooltip lists each month on its own line.
                    Dim intSummeTage As Integer = lstArbeitstage.Sum(Function(fc) fc.AnzahlArbeitstage)
                    Dim enmBundesland As Bundesland.EnumBundesland = CType(Classes.AppSettings.Adresse.Bundesland, Bundesland.EnumBundesland)
                    .Content = intSummeTage
                    Dim strToolTipArbeitstage As String = "Anzahl Arbeitstage für den Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("MM-yy") & " bis " & Classes.AppSettings.KostenanalyseEnde.ToString("MM-yy") & vbCrLf & "Bundesland: " & Bundesland.GetBundeslandBezeichnung(enmBundesland)
                    For Each tage As Arbeitstage In lstArbeitstage
                        strToolTipArbeitstage = strToolTipArbeitstage & vbCrLf & tage.Monat.ToString("00") & "-" & tage.Jahr.ToString("0000") & " =  " & tage.AnzahlArbeitstage.ToString & " Arbeitstage"
                    Next
                    strToolTipArbeitstage = strToolTipArbeitstage & vbCrLf & vbCrLf & "Gesamt: " & intSummeTage.ToString & " Tage"
                    RadToolTipService.SetToolTipContent(lblJahresauswertungArbeitstage, strToolTipArbeitstage)
                End If
            End With

            If pbolNoBinding Then
                radgrdJahresauswertungÜbersicht.ItemsSource = Nothing
                lblStundenSoll.Content = String.Empty
                lblStundenSoll.ToolTip = Nothing
                lblStundenFehlzeit.Content = String.Empty
                lblStundenFehlzeit.ToolTip = Nothing
                lblStundenProduktiv.Content = String.Empty
                lblStundenProduktiv.ToolTip = Nothing
                lblStundenAbgerechnet.Content = String.Empty
                lblStundenAbgerechnet.ToolTip = Nothing
                lblStundenEffektiv.Content = String.Empty
                lblStundenEffektiv.ToolTip = Nothing
                lblStundenSaldo.Content = String.Empty
                lblStundenSaldo.ToolTip = Nothing
                lblStundenSaldo.Background = New SolidColorBrush(Colors.Transparent)
                lblStundenSaldoProzent.Content = String.Empty
                lblStundenSaldoProzent.ToolTip = Nothing
                lblStundenSaldoProzent.Background = New SolidColorBrush(Colors.Transparent)
            Else
                ' Absence hours per month are 8 per planner entry dated in that month, so five
                ' entries give 40 hours. The window runs from day 1 up to, but not including, day
                ' 1 of the next month. Productive hours are target minus absence, for example 2520
                ' - 40 = 2480.
                For Each ja As Classes.Jahresauswertung In Classes.AppSettings.Jahresauswertung
                    Dim datVon As Date = DateSerial(ja.Jahr, ja.Monat, 1)
                    Dim datBis As Date = DateAdd(DateInterval.Month, 1, datVon)
                    Dim lstFehlzeiten As List(Of Classes.DataClasses.Plan_Projektdaten) = Classes.AppSettings.FehlzeitenKalenderjahr.FindAll(Function(fc) fc.Datum >= datVon And fc.Datum < datBis)
                    Dim strQuelle As String = "Quelle: Winplaner" & vbCrLf
                    If lstFehlzeiten.Count > 0 Then
                        ja.StundenFehlzeit = lstFehlzeiten.Count * 8.0
                        strQuelle = strQuelle & lstFehlzeiten.Count.ToString & " Fehlzeiten im Zeitraum: " & datVon.ToString("dd.MM.yy") & " - " & DateAdd(DateInterval.Day, -1, datBis).ToString("dd.MM.yy")
                    Else
                        If Not Classes.AppSettings.DemoModus Then
                            ja.StundenFehlzeit = 0
                            strQuelle = strQuelle & "keine Fehlzeiten im Zeitraum: " & datVon.ToString("dd.MM.yy") & " - " & DateAdd(DateInterval.Day, -1, datBis).ToString("dd.MM.yy")
                        End If
                    End If
                    ja.ToolTipStundenFehlzeiten = strQuelle
                    ja.StundenProduktiv = ja.StundenSoll - ja.StundenFehlzeit
                    ja.ToolTipStundenProduktiv = "Soll-Stunden abzgl. Fehlzeiten" & vbCrLf & "[" & ja.StundenSoll.ToString("0") & " - " & ja.StundenFehlzeit.ToString("0]")
                Next

                With radgrdJahresauswertungÜbersicht
                    .ItemsSource = Classes.AppSettings.Jahresauswertung
                    ' Preselects the row for the current calendar month, matched by month number
                    ' only. With a range spanning two years the first matching row wins. If the
                    ' month lies outside the range, nothing is selected.
                    Dim jaAktuell As Classes.Jahresauswertung = Classes.AppSettings.Jahresauswertung.Find(Function(fc) fc.Monat = DatePart(DateInterval.Month, Date.Today))
                    If Not IsNothing(jaAktuell) Then
                        .SelectedItem = jaAktuell
                        .ScrollIntoView(jaAktuell)
                    End If
                End With

                lblStundenSoll.Content = Classes.AppSettings.Jahresauswertung.Sum(Function(fc) fc.StundenSoll).ToString("#,##0")
                RadToolTipService.SetToolTipContent(lblStundenSoll, "Soll-Stunden (Gesamt ) für den Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseStart.ToString("yy") & " bis " & Classes.AppSettings.KostenanalyseEnde.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseEnde.ToString("yy") & vbCrLf & "[Einzelwerte siehe Spalte: Stunden (Soll)]")

                lblStundenFehlzeit.Content = Classes.AppSettings.Jahresauswertung.Sum(Function(fc) fc.StundenFehlzeit).ToString("#,##0")
                RadToolTipService.SetToolTipContent(lblStundenFehlzeit, "Fehlzeiten-Stunden (Gesamt) für den Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseStart.ToString("yy") & " bis " & Classes.AppSettings.KostenanalyseEnde.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseEnde.ToString("yy") & vbCrLf & "[Einzelwerte siehe Spalte: Fehlzeiten (Std.)]")

                lblStundenProduktiv.Content = Classes.AppSettings.Jahresauswertung.Sum(Function(fc) fc.StundenProduktiv).ToString("#,##0")
                RadToolTipService.SetToolTipContent(lblStundenProduktiv, "Produktiv-Stunden (Gesamt) für den Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseStart.ToString("yy") & " bis " & Classes.AppSettings.KostenanalyseEnde.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseEnde.ToString("yy") & vbCrLf & "[Einzelwerte siehe Spalte: Stunden (produktiv)]")

                lblStundenAbgerechnet.Content = Classes.AppSettings.StundenProjektergebnis.ToString("#,##0")
                RadToolTipService.SetToolTipContent(lblStundenAbgerechnet, "Projektzeit aus dem Projektergebnis für abgeschlossene " & vbCrLf & "Projekte (Rechnung- oder Schlußrechnung gedruckt)" & vbCrLf & "für den Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseStart.ToString("yy") & " bis " & Classes.AppSettings.KostenanalyseEnde.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseEnde.ToString("yy"))

                lblStundenEffektiv.Content = Classes.AppSettings.StundenLohnwerte.ToString("#,##0")
                RadToolTipService.SetToolTipContent(lblStundenEffektiv, "verbuchte Stunden aus der Nachkalkulation" & vbCrLf & "für den Zeitraum: " & Classes.AppSettings.KostenanalyseStart.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseStart.ToString("yy") & " bis " & Classes.AppSettings.KostenanalyseEnde.ToString("MM") & "-" & Classes.AppSettings.KostenanalyseEnde.ToString("yy"))

                ' The saldo compares billed project hours with booked hours: 8316 - 7900 = 416
                ' shows green, and a negative value shows red. Exactly 0 leaves the background as
                ' it was, which is transparent after a clearing call.
                Dim dblSaldo As Double = Classes.AppSettings.StundenProjektergebnis - Classes.AppSettings.StundenLohnwerte
                With lblStundenSaldo
                    .Content = dblSaldo.ToString("#,##0")
                    If dblSaldo < 0 Then
                        .Background = New SolidColorBrush(Colors.Tomato)
                    ElseIf dblSaldo > 0 Then
                        .Background = New SolidColorBrush(Colors.LightGreen)
                    End If
                    RadToolTipService.SetToolTipContent(lblStundenSaldo, "Differenz zwischen verrechneten Stunden (Projektergebnis) " & vbCrLf & "und den Produktivstunden (Nachkalkulation)" & vbCrLf & "[" & Classes.AppSettings.StundenProjektergebnis.ToString("#,##0") & " - " & Classes.AppSettings.StundenLohnwerte.ToString("#,##0") & "]")
                End With

                ' The percentage difference is relative to booked hours: 1100 billed against 1000
                ' booked gives 1100 x 100 / 1000 - 100 = 10.0, shown as "+ 10.0%". With no booked
                ' hours the division is skipped and the value stays 0. A value of exactly 0 sets
                ' neither text nor colour.
                With lblStundenSaldoProzent
                    Dim dblProzent As Double = 0
                    If Classes.AppSettings.StundenLohnwerte > 0 Then
                        dblProzent = Classes.AppSettings.StundenProjektergebnis * 100 / Classes.AppSettings.StundenLohnwerte - 100
                    End If
                    If dblProzent < 0 Then
                        .Content = dblProzent.ToString("0.0") & "%"
                        .Background = New SolidColorBrush(Colors.Tomato)
                    ElseIf dblProzent > 0 Then
                        .Content = "+ " & dblProzent.ToString("0.0") & "%"
                        .Background = New SolidColorBrush(Colors.LightGreen)
                    End If
                    RadToolTipService.SetToolTipContent(lblStundenSaldoProzent, "prozentuale Differenz zwischen verrechneten Stunden (Projektergebnis) " & vbCrLf & "und den Produktivstunden (Nachkalkulation)")
                End With
            End If

            If pbolNoBinding Then
                grdChart.Visibility = Visibility.Collapsed
                radgrdBWA.ItemsSource = Nothing
            Else
                ' The chart is rebuilt before it becomes visible. The BWA table then gets one row
                ' per month of the range, looped like the head count in GetData.
                LoadChartJahresauswertung()
                grdChart.Visibility = Visibility.Visible
                Dim datMonat As Date = Classes.AppSettings.KostenanalyseStart
                Dim lstBWA As New List(Of Classes.DataClasses.BWA)
                Do While datMonat < Classes.AppSettings.KostenanalyseEnde
                    ' Demo rows use random amounts and two fixed sample projects. The surplus
                    ' value is the sum of the projects' Differenz times the random average hourly
                    ' rate, rounded to two decimals.
                    If Classes.AppSettings.DemoModus Then
                        Classes.DummyData.GetRandom(90000, 110000)
                        Dim lstUeberschuss As New List(Of Classes.DataClasses.StdUeberschussBerechnung)
                        lstUeberschuss.Add(New Classes.DataClasses.StdUeberschussBerechnung With {.PrjNr = "180403-A", .KundenName = "Musterkunde, Musterstadt", .Lohnwerte = 304, .IstStdPrjErg = 221})
                        lstUeberschuss.Add(New Classes.DataClasses.StdUeberschussBerechnung With {.PrjNr = "180816-B", .KundenName = "Beispielkunde, Beispielstadt", .Lohnwerte = 507, .IstStdPrjErg = 612})
                        Dim dblVerrechnungssatz As Double = Classes.DummyData.GetRandom(45, 55)
                        Dim dblUeberschuss As Double = Math.Round(lstUeberschuss.Sum(Function(fc) fc.Differenz) * dblVerrechnungssatz, 2)
                        Dim objBWA As New Classes.DataClasses.BWA
                        With objBWA
                            .Monat = DatePart(DateInterval.Month, datMonat)
                            .Jahr = DatePart(DateInterval.Year, datMonat)
                            .Gesamtkosten = Classes.DummyData.GetRandom(90000, 110000)
                            .NeutralAufwand = Classes.DummyData.GetRandom(9000, 11000)
                            .NeutralErtrag = Classes.DummyData.GetRandom(9000, 11000)
                            .SonstigeErloese = Classes.DummyData.GetRandom(4000, 6000)
                            .KalkKosten = 0
                            .ProduktivStunden = Classes.DummyData.GetRandom(2300, 2700)
                            .StundenVerrechnungssatzMittel = dblVerrechnungssatz
                            ' Productive hours times the average rate minus productive hours times
                            ' the cost per productive hour: 2500 hours at a rate of 50 and a cost
                            ' of 48 give 125000 - 120000 = 5000.
                            .DiffKostenKalkStunden = Math.Round(.ProduktivStunden * .StundenVerrechnungssatzMittel - .ProduktivStunden * .KostenProduktivStunden, 2)
                            .UeberschussGutStunden = dblUeberschuss
                            .ToolTipProduktivStunden = "Produktivstunden Monat: " & .MonatDisplay & " aus der BWA." & vbCrLf & "(Quelle: Lohnwerte aus NK oder übermittelt vom Steuerbüro)."
                            .ToolTipKostenProduktivStunden = "   Gesamtkosten" & vbCrLf & " + neutraler Aufwand" & vbCrLf & " + neutraler Ertrag" & vbCrLf & " + sonst. Erlöse" & vbCrLf & " + kalk. Kosten" & vbCrLf & "=======================" & vbCrLf & " / produktive Stunden " & vbCrLf & "=======================" & vbCrLf & " = Kosten produktive Stunden"
                            .ToolTipStundenVerrechnungssatzMittel = "Lohnwerte (NK) Monat: " & .MonatDisplay & " (je Projekt)" & vbCrLf & "/ verrechneter Lohn (Velvelor)." & vbCrLf & "detailierte Infos zur Berechnung" & vbCrLf & "siehe Button: [mittl. Std. Ver.-Satz] in Modul: BWA."
                            .ToolTipDiffKostenKalkStunden = "  (produktive Stunden x durchschnittl. Std.-Ver.-Satz) abzgl. (produktive Stunden x tatsächliche Kosten/Std.)"
                            .StdUeberschussberechnungList = lstUeberschuss
                        End With
                        lstBWA.Add(objBWA)
                    Else
                        ' Outside demo mode the month's BWA comes from AppSettings.BWA, matched by
                        ' year and month. A month without one gets a row carrying only Monat and
                        ' Jahr, so the grid still lists every month.
                        Dim objBWA As Classes.DataClasses.BWA = Classes.AppSettings.BWA.Find(Function(fc) fc.Jahr = DatePart(DateInterval.Year, datMonat) And fc.Monat = DatePart(DateInterval.Month, datMonat))
                        If IsNothing(objBWA) Then
                            lstBWA.Add(New Classes.DataClasses.BWA With {.Monat = DatePart(DateInterval.Month, datMonat), .Jahr = DatePart(DateInterval.Year, datMonat)})
                        Else
                            With objBWA
                                ' Same formula as in the demo branch, recomputed on the stored BWA
                                ' object itself, so the values in AppSettings.BWA change too.
                                .DiffKostenKalkStunden = Math.Round(.ProduktivStunden * .StundenVerrechnungssatzMittel - .ProduktivStunden * .KostenProduktivStunden, 2)
                                .ToolTipProduktivStunden = "Produktivstunden Monat: " & .MonatDisplay & " aus der BWA." & vbCrLf & "(Quelle: Lohnwerte aus NK oder übermittelt vom Steuerbüro)."
                                .ToolTipKostenProduktivStunden = "   Gesamtkosten" & vbCrLf & " + neutraler Aufwand" & vbCrLf & " + neutraler Ertrag" & vbCrLf & " + sonst. Erlöse" & vbCrLf & " + kalk. Kosten" & vbCrLf & "=======================" & vbCrLf & " / produktive Stunden " & vbCrLf & "=======================" & vbCrLf & " = Kosten produktive Stunden"
                                .ToolTipStundenVerrechnungssatzMittel = "Lohnwerte (NK) Monat: " & .MonatDisplay & " (je Projekt)" & vbCrLf & "/ verrechneter Lohn (Velvelor)." & vbCrLf & "detailierte Infos zur Berechnung" & vbCrLf & "siehe Button: [mittl. Std. Ver.-Satz] in Modul: BWA."
                                .ToolTipDiffKostenKalkStunden = "  (produktive Stunden x durchschnittl. Std.-Ver.-Satz) abzgl. (produktive Stunden x tatsächliche Kosten/Std.)"
                            End With
                            lstBWA.Add(objBWA)
                        End If
                        ' Fills each row's project list from GetUeberschussGutStunden and sets its
                        ' surplus value to the total Differenz times the row's average hourly
                        ' rate. The loop covers every row added so far, so earlier months are
                        ' computed again on each later pass. A Nothing result is replaced by an
                        ' empty list, so Sum and the dialog's Count work.
                        For Each bwaMonat As Classes.DataClasses.BWA In lstBWA
                            bwaMonat.StdUeberschussberechnungList = GetUeberschussGutStunden(bwaMonat.Monat, bwaMonat.Jahr)
                            If IsNothing(bwaMonat.StdUeberschussberechnungList) Then
                                bwaMonat.StdUeberschussberechnungList = New List(Of Classes.DataClasses.StdUeberschussBerechnung)
                            End If
                            ' For example, Differenz totals of 12.5 hours at an average rate of 48
                            ' give 600, rounded to two decimals.
                            bwaMonat.UeberschussGutStunden = Math.Round(bwaMonat.StdUeberschussberechnungList.Sum(Function(fc) fc.Differenz) * bwaMonat.StundenVerrechnungssatzMittel, 2)
                        Next
                    End If
                    datMonat = DateAdd(DateInterval.Month, 1, datMonat)
                Loop
                radgrdBWA.ItemsSource = lstBWA
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the per-project comparison for the invoices of one month. Each project with an
    ''' invoice dated in pintMonat/pintJahr appears once, with its booked hours (Lohnwerte) and
    ''' actual project hours (IstStdPrjErg). It returns an empty list when the month has no
    ''' invoices, and Nothing when the project result fails to load or an exception occurs. It reads
    ''' AppSettings.Rechnungen, Lohnarten and the range, so GetData must have run.
    ''' </summary>
    Private Function GetUeberschussGutStunden(pintMonat As Integer, pintJahr As Integer) As List(Of Classes.DataClasses.StdUeberschussBerechnung)
        Dim strWhere As String = String.Empty
        Dim dicParameter As New Dictionary(Of String, Object)
        Dim lstUeberschuss As New List(Of Classes.DataClasses.StdUeberschussBerechnung)
        Try
            ' Booked hours are taken from the whole analysis range, not only this month; the month
            ' only decides which projects are included.
            dicParameter.Add("DatumVon", Classes.AppSettings.KostenanalyseStart)
            dicParameter.Add("DatumBis", Classes.AppSettings.KostenanalyseEnde)
            dicParameter.Add("PrjNrStdProjekte", "99999999")
            strWhere = " where (Datum >= @DatumVon And Datum <= @DatumBis and PrjNr <> @PrjNrStdProjekte) and ("
            Dim lstPrjNr As New List(Of String)
            Dim intPrj As Integer = 0
            ' intPrj grows for every matching invoice, including repeats of a project, so
            ' parameter numbers may skip (1, 3, ...) but stay unique. A second invoice of the same
            ' project adds nothing, because Find returns Nothing only when the number is not yet
            ' in lstPrjNr.
            For Each rechnung As Classes.DataClasses.RechausRechnungen In Classes.AppSettings.Rechnungen
                If DatePart(DateInterval.Month, rechnung.Datum.Value) = pintMonat Then
                    If DatePart(DateInterval.Year, rechnung.Datum.Value) = pintJahr Then
                        intPrj += 1
                        If IsNothing(lstPrjNr.Find(Function(fc) fc = rechnung.RepPrjNr)) Then
                            lstPrjNr.Add(rechnung.RepPrjNr)
                            strWhere = strWhere & "PrjNr = @PrjNr" & intPrj.ToString & " or "
                            dicParameter.Add("PrjNr" & intPrj.ToString, rechnung.RepPrjNr)
                            ' Each project row starts with zero hours, and the two passes below
                            ' fill it in.
                            lstUeberschuss.Add(New Classes.DataClasses.StdUeberschussBerechnung With {.PrjNr = rechnung.RepPrjNr, .KundenName = rechnung.KundenName, .Lohnwerte = 0, .IstStdPrjErg = 0, .Differenz = 0})
                        End If
                    End If
                End If
            Next
            If lstPrjNr.Count = 0 Then
                Return lstUeberschuss
            End If

            ' Removes the trailing " or " the same way GetData does, leaving one bracketed OR list
            ' of project parameters.
            strWhere = strWhere.Substring(0, strWhere.Length - 4) & ")"
            Dim lstLohnwerte As List(Of Classes.DataClasses.Nachka_Lohnwert) = Classes.DataClasses.Nachka_Lohnwert.GetLohnwerte(Application.DataAccess, strWhere, dicParameter, "TblLW")
            If lstLohnwerte.Count > 0 Then
                ' Filters the same way GetData does: positive hours only, minus wage types flagged
                ' StundenNichtRechnen. Here each hour is added to the row of its own project, and
                ' rows for projects outside the list are ignored.
                For Each lohnwert As Classes.DataClasses.Nachka_Lohnwert In lstLohnwerte
                    Dim intIndex As Integer = 0
                    For Each dblStd As Double In lohnwert.StundenListe
                        If dblStd > 0 Then
                            Dim bolNichtRechnen As Boolean = False
                            If lohnwert.LohnartRecNrListe(intIndex) > 0 Then
                                Dim lohnart As Classes.DataClasses.Nachka_Lohnart = Classes.AppSettings.Lohnarten.Find(Function(fc) fc.RecordNr = lohnwert.LohnartRecNrListe(intIndex))
                                If Not IsNothing(lohnart) AndAlso lohnart.StundenNichtRechnen Then
                                    bolNichtRechnen = True
                                End If
                            End If
                            Dim ueberschuss As Classes.DataClasses.StdUeberschussBerechnung = lstUeberschuss.Find(Function(fc) fc.PrjNr = lohnwert.PrjNr)
                            If Not IsNothing(ueberschuss) AndAlso Not bolNichtRechnen Then
                                ueberschuss.Lohnwerte += dblStd
                            End If
                        End If
                        intIndex += 1
                    Next
                Next
            End If

            ' Queries all projects of the month at once. Each result is matched back to its row by
            ' PrjNr and rounded to two decimals.
            Dim repErgebnis As New Classes.DataClasses.ProjektergebnisRepository(Application.DataAccess)
            Dim strFehler As String = String.Empty
            Dim lstErgebnis As List(Of Classes.DataClasses.Projektergebnis) = repErgebnis.GetByPrjNrList(lstPrjNr, strFehler)
            If Not String.IsNullOrEmpty(strFehler) Then
                MessageBox.Show("Fehler beim Laden des Projektergebnisses." & vbCrLf & strFehler, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return Nothing
            End If
            ' Nothing here means no result rows and leaves every IstStdPrjErg at 0.
            If Not IsNothing(lstErgebnis) Then
                For Each ergebnis As Classes.DataClasses.Projektergebnis In lstErgebnis
                    Dim ueberschuss As Classes.DataClasses.StdUeberschussBerechnung = lstUeberschuss.Find(Function(fc) fc.PrjNr = ergebnis.PrjNr)
                    If Not IsNothing(ueberschuss) Then
                        ueberschuss.IstStdPrjErg = Math.Round(ergebnis.Ist_StdProjekt, 2)
                    End If
                Next
            End If
            Return lstUeberschuss
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the chart from scratch on every call. Both host grids are emptied first, so
    ''' repeated calls replace the chart instead of stacking a second one. The target, productive
    ''' and absence series each get one point per Jahresauswertung row, with the name from
    ''' GetMonatName(..., True) as category.
    ''' </summary>
    Private Sub LoadChartJahresauswertung()
        Try
            grdChartJahresauswertung.Children.Clear()
            grdChartLegende.Children.Clear()

            Dim chartJahresauswertung As New RadCartesianChart
            chartJahresauswertung.Palette = ChartPalettes.VisualStudio2013
            Dim achseHorizontal As New CategoricalAxis
            Dim achseVertikal As New LinearAxis
            chartJahresauswertung.HorizontalAxis = achseHorizontal
            With chartJahresauswertung.HorizontalAxis
                .FontSize = 11
                .LabelFitMode = AxisLabelFitMode.MultiLine
            End With
            chartJahresauswertung.VerticalAxis = achseVertikal
            Dim gridChart As New CartesianChartGrid
            chartJahresauswertung.Grid = gridChart
            chartJahresauswertung.Grid.MajorLinesVisibility = GridLineVisibility.XY

            Dim serieSoll As New BarSeries
            Dim serieFehlzeit As New BarSeries
            Dim serieProduktiv As New BarSeries
            Dim legendeSoll As New SeriesLegendSettings With {.Title = "Soll"}
            Dim legendeFehlzeit As New SeriesLegendSettings With {.Title = "Fehlzeit"}
            Dim legendeProduktiv As New SeriesLegendSettings With {.Title = "Produktiv"}
            serieSoll.LegendSettings = legendeSoll
            serieFehlzeit.LegendSettings = legendeFehlzeit
            serieProduktiv.LegendSettings = legendeProduktiv

            For Each ja As Classes.Jahresauswertung In Classes.AppSettings.Jahresauswertung
                serieSoll.DataPoints.Add(New CategoricalDataPoint With {.Category = DateTimeFunctions.GetMonatName(ja.Monat, True), .Value = ja.StundenSoll})
                serieProduktiv.DataPoints.Add(New CategoricalDataPoint With {.Category = DateTimeFunctions.GetMonatName(ja.Monat, True), .Value = ja.StundenProduktiv})
                serieFehlzeit.DataPoints.Add(New CategoricalDataPoint With {.Category = DateTimeFunctions.GetMonatName(ja.Monat, True), .Value = ja.StundenFehlzeit})
            Next

            ' Series are added in the order target, productive, absence. That order sets their bar
            ' order and palette colours, and the legend below lists them the same way.
            chartJahresauswertung.Series.Add(serieSoll)
            chartJahresauswertung.Series.Add(serieProduktiv)
            chartJahresauswertung.Series.Add(serieFehlzeit)
            grdChartJahresauswertung.Children.Add(chartJahresauswertung)

            Dim legende As New RadLegend With {.VerticalAlignment = VerticalAlignment.Center}
            ' The legend shows the chart's own legend items, so its titles come from the
            ' LegendSettings set on each series above.
            legende.Items = chartJahresauswertung.LegendItems
            grdChartLegende.Children.Add(legende)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
