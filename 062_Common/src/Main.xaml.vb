' Part of the main planning window: it holds drag-and-drop state and computes daily staff
' utilisation for a date range. Both utilisation methods build one MitarbeiterAuslastungDatum
' entry per calendar day from pdatStart to pdatEnde. They count the personnel numbers assigned on
' each day from the Typ 0 rows of PlanBZPData.GetDataProjektDatenZeitraum and turn that count into
' a percentage of the company headcount. They then average the percentages over working days, feed
' the average into the chart and the Kolonnenplanung slider and label, list double-booked
' employees in the tooltip of radmnuitmInfo, and store the day list in
' MitarbeiterAuslastung.MitarbeiterAuslastungDatum. _AuslastungUpdate walks the construction
' phases it is given, while AuslastungUpdatePro walks the days and looks up each row's phase
' itself.
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing
Imports System.Windows.Forms
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.GridView
Imports AutoCompleteTextBox.Editors
Imports Geocoding
Imports Geocoding.Google
Imports DataObjects
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.Classes

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' Menu item whose tooltip lists employees assigned more than once on a day. Both utilisation
    ''' methods make it visible only when that list is non-empty and collapse it otherwise.
    ''' </summary>
    Friend WithEvents radmnuitmInfo As Telerik.Windows.Controls.RadMenuItem

#Region " Eigenschaften "

    ''' <summary>
    ''' Declared WithEvents, so handler methods with Handles clauses on this field are attached
    ''' whenever an instance is assigned to it.
    ''' </summary>
    Public WithEvents VelveLorImport As VelveLorImport

    ''' <summary>
    ''' Backing field for appBeforeEditing. The property stores and returns the appointment
    ''' reference as given, without any check.
    ''' </summary>
    Private _appBeforeEditing As IAppointment
    Public Property appBeforeEditing() As IAppointment
        Get
            Return _appBeforeEditing
        End Get
        Set(ByVal value As IAppointment)
            _appBeforeEditing = value
        End Set
    End Property

    ''' <summary>
    ''' Created together with each Main instance. WithEvents lets Handles clauses react to its
    ''' events.
    ''' </summary>
    Public WithEvents CustomDragDropBehavior As New CustomDragDropBehavior

    ''' <summary>
    ''' Shared, so a single value is seen by every Main instance and stays until it is overwritten.
    ''' The property adds no checks.
    ''' </summary>
    Private Shared _DropFahrzeugMaschine As DataObjects.FahrzeugMaschine
    Public Shared Property DropFahrzeugMaschine() As DataObjects.FahrzeugMaschine
        Get
            Return _DropFahrzeugMaschine
        End Get
        Set(ByVal value As DataObjects.FahrzeugMaschine)
            _DropFahrzeugMaschine = value
        End Set
    End Property

    ''' <summary>
    ''' Shared like _DropFahrzeugMaschine: one ProjektArt value for all windows, set and read
    ''' through DropProjektArt.
    ''' </summary>
    Private Shared _DropProjektArt As DataObjects.ProjektArt

    Public Shared Property DropProjektArt() As DataObjects.ProjektArt
        Get
            Return _DropProjektArt
        End Get
        Set(ByVal value As DataObjects.ProjektArt)
            _DropProjektArt = value
        End Set
    End Property

#End Region

#Region "SUB/FUNCTION-Members"

    ''' <summary>
    ''' Mitarbeiteranzahl je Tag ermitteln
    ''' </summary>
    Sub _AuslastungUpdate(ByVal pProjektÜbersichtBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime)

        ' Only rows with Typ 0 are read from the project data. The same value is used in both
        ' Select filters below.
        Dim intTyp As Integer = 0
        Try
            ''max Mitarbeiteranzahl für Beobachtungszeitraum ermitteln
            Dim intMitarbeiteranzahl As Integer = 0

            ' Headcount divisor: the number of loaded employees, or the company default when none
            ' are loaded. If the divisor is zero, the per-phase loop is skipped and every day
            ' keeps 0%.
            If AppSettings.Mitarbeiter.Count > 0 Then
                intMitarbeiteranzahl = AppSettings.Mitarbeiter.Count
            Else
                intMitarbeiteranzahl = AppSettings.EinstellungenFirma.MitarbeiterAnzahlDefault
            End If

            ' One entry per calendar day with both ends included, weekends and holidays too; e.g.
            ' 01.03 to 03.03 gives three entries. If pdatStart is after pdatEnde, the list stays
            ' empty and the shown average falls back to 0.
            Dim listMitarbeiterAuslastungTage As New List(Of MitarbeiterAuslastungDatum)
            Dim datTag As DateTime
            datTag = pdatStart
            Do Until datTag > pdatEnde
                Dim objMA As New MitarbeiterAuslastungDatum
                objMA.Datum = datTag
                objMA.AnzahlMitarbeiter = 0
                objMA.AuslastungTag = 0
                objMA.MitarbeiterPersNr = ""
                objMA.MitarbeiterMehrfachzuordnung = ""
                listMitarbeiterAuslastungTage.Add(objMA)
                datTag = DateAdd(DateInterval.Day, 1, datTag)
            Loop

            'Mitarbeiteranzahl je Tag ermitteln
            Dim dsProjektDataBaustellen As DataSet
            Dim fileDirectory = ""
            ' Fetched once for the whole range and then filtered in memory for each day with
            ' DataTable.Select.
            dsProjektDataBaustellen = PlanBZPData.GetDataProjektDatenZeitraum(fileDirectory, "", False, pdatStart, pdatEnde, True, True)

            If intMitarbeiteranzahl > 0 Then

                For Each objBP As CommonPlanBZP.DataObjects.Bauphase In pProjektÜbersichtBauphasen

                    Dim strURL As String
                    strURL = objBP.URL
                    ' Phases flagged Fremdleistung add nobody to the count.
                    If Not objBP.Fremdleistung Then

                        'Datum vorprüfen
                        If objBP.Ende < pdatStart Or objBP.Beginn > pdatEnde Then
                        Else

                            ' Only phases that overlap the range get here. Days of such a phase
                            ' that lie outside the range have no list entry and are skipped by the
                            ' Nothing check below.
                            datTag = objBP.Beginn
                            Do Until datTag > objBP.Ende

                                ' Sundays and holidays never count. Saturdays count only when
                                ' SamstagArbeit is set in the company settings.
                                If Weekday(datTag) <> FirstDayOfWeek.Sunday AndAlso _
                                            PlanBZPData.IsFeiertag(datTag) = False Then

                                    If DateAndTime.Weekday(datTag) = vbSaturday AndAlso AppSettings.EinstellungenFirma.SamstagArbeit = False Then
                                    Else

                                        Dim fundMA As MitarbeiterAuslastungDatum
                                        fundMA = listMitarbeiterAuslastungTage.Find(Function(m) m.Datum = datTag)
                                        If Not IsNothing(fundMA) Then

                                            ' Rows are matched by Typ and by Datum written as
                                            ' dd.MM.yyyy text. The rows of this particular phase
                                            ' are picked by PrjNr in the loop below.
                                            Dim foundrows() As DataRow = dsProjektDataBaustellen.Tables(0).Select("Typ = " + intTyp.ToString() + " AND Datum = '" + datTag.ToString("dd.MM.yyyy") + "'")

                                            Dim strPersNr As String = ""

                                            ' Collects the personnel numbers of this phase on this
                                            ' day into a ';'-joined string. For example, 101;102;
                                            ' is trimmed to 101;102 by the check that follows.
                                            For Each dr As DataRow In foundrows
                                                If dr("PrjNr") = objBP.PrjNr Then
                                                    strPersNr = strPersNr + (dr("Nummer") + ";")
                                                End If
                                            Next

                                            If Not String.IsNullOrEmpty(strPersNr) Then
                                                If strPersNr.EndsWith(";") Then
                                                    strPersNr = strPersNr.Substring(0, strPersNr.Length - 1)
                                                End If
                                            End If


                                            If Not String.IsNullOrEmpty(strPersNr) Then
                                                ' First phase seen for this day: every number in the
                                                ' string is counted (101;102 adds 2), and the string
                                                ' becomes the day's list.
                                                If String.IsNullOrEmpty(fundMA.MitarbeiterPersNr) Then
                                                    Dim iMaFund As Integer = 0
                                                    If Not String.IsNullOrEmpty(strPersNr) Then
                                                        iMaFund = strPersNr.Split(";"c).Length
                                                    End If
                                                    fundMA.AnzahlMitarbeiter = fundMA.AnzahlMitarbeiter + iMaFund
                                                    fundMA.MitarbeiterPersNr = fundMA.MitarbeiterPersNr + strPersNr
                                                Else
                                                    ' Later phases are merged number by number against
                                                    ' the numbers already listed for the day. Example:
                                                    ' day list 101;102 and new 102;103 give count +1 for
                                                    ' 103, list 101;102;103, and 102 recorded once in
                                                    ' MitarbeiterMehrfachzuordnung.
                                                    Dim arrListeNeueMitarbeiter() As String
                                                    arrListeNeueMitarbeiter = strPersNr.Split(";"c)
                                                    Dim arrMitarbeiterVorhanden() As String
                                                    arrMitarbeiterVorhanden = fundMA.MitarbeiterPersNr.ToString.Split(";"c)

                                                    For Each MANeu As String In arrListeNeueMitarbeiter

                                                        If Not String.IsNullOrEmpty(MANeu) Then
                                                            If Array.IndexOf(arrMitarbeiterVorhanden, MANeu) >= 0 Then
                                                                ' The number 9999 is counted again on every repeat
                                                                ' instead of being recorded as a double booking.
                                                                If MANeu = "9999" Then
                                                                    fundMA.AnzahlMitarbeiter = fundMA.AnzahlMitarbeiter + 1
                                                                Else
                                                                    Dim arrMultiple() As String
                                                                    arrMultiple = fundMA.MitarbeiterMehrfachzuordnung.ToString.Split(";"c)

                                                                    If Array.IndexOf(arrMultiple, MANeu) < 0 Then

                                                                        If Not String.IsNullOrEmpty(fundMA.MitarbeiterMehrfachzuordnung) Then
                                                                            fundMA.MitarbeiterMehrfachzuordnung = fundMA.MitarbeiterMehrfachzuordnung + ";"
                                                                        End If
                                                                        fundMA.MitarbeiterMehrfachzuordnung = fundMA.MitarbeiterMehrfachzuordnung + MANeu
                                                                    End If
                                                                End If
                                                            Else
                                                                ' A number not yet listed for the day is counted and
                                                                ' appended after a ';' separator.
                                                                fundMA.AnzahlMitarbeiter = fundMA.AnzahlMitarbeiter + 1
                                                                If Not fundMA.MitarbeiterPersNr.ToString.EndsWith(";") Then
                                                                    fundMA.MitarbeiterPersNr = fundMA.MitarbeiterPersNr + ";"
                                                                End If
                                                                fundMA.MitarbeiterPersNr = fundMA.MitarbeiterPersNr + MANeu
                                                            End If
                                                        End If

                                                    Next

                                                End If
                                            Else
                                                fundMA.AnzahlMitarbeiter = fundMA.AnzahlMitarbeiter + 0
                                            End If

                                            ' Recomputed after each phase, so it always matches
                                            ' the current count: e.g. 3 of 8 employees gives 37.5,
                                            ' which rounds to 38. Math.Round rounds halves to the
                                            ' nearest even number.
                                            fundMA.AuslastungTag = Math.Round(Math.Round((fundMA.AnzahlMitarbeiter * 100) / intMitarbeiteranzahl, 0))


                                        End If

                                    End If

                                End If

                                datTag = DateAdd(DateInterval.Day, 1, datTag)
                            Loop

                        End If
                    End If

                Next

            End If

            ' The average covers only Monday to Friday days that are not holidays, so Saturdays
            ' are left out even when SamstagArbeit is set.
            Dim intAnzahlTage As Integer = 0
            Dim intAuslastungBeobachtungszeitraum As Integer = 0
            Dim strTooltipText As String
            strTooltipText = String.Empty
            For Each itemMA1 As MitarbeiterAuslastungDatum In listMitarbeiterAuslastungTage

                If Weekday(itemMA1.Datum) <> FirstDayOfWeek.Saturday AndAlso Weekday(itemMA1.Datum) <> FirstDayOfWeek.Sunday AndAlso
                            PlanBZPData.IsFeiertag(itemMA1.Datum) = False Then
                    If itemMA1.Datum >= pdatStart AndAlso
                    itemMA1.Datum <= pdatEnde Then
                        intAnzahlTage = intAnzahlTage + 1
                        intAuslastungBeobachtungszeitraum = intAuslastungBeobachtungszeitraum + itemMA1.AuslastungTag

                        ' Rows are sorted by Nummer and exclude PrjNr 99999999, so equal numbers
                        ' lie next to each other. Each row whose number equals the previous row's
                        ' number adds a tooltip line, so an employee with three rows on a day
                        ' appears twice.
                        Dim foundrows() As DataRow = dsProjektDataBaustellen.Tables(0).Select("Typ = " + intTyp.ToString() + " AND Datum = '" + itemMA1.Datum.ToString("dd.MM.yyyy") + "' AND PrjNr <> '99999999'", "Nummer")
                        If foundrows.Length > 0 Then
                            Dim aktMA As New List(Of String)
                            Dim strMANr As String = String.Empty
                            For Each row As DataRow In foundrows
                                If row("Nummer").ToString() <> strMANr Then
                                    strMANr = row("Nummer").ToString()
                                Else
                                    Dim fundMitarbeiter As DataObjects.Mitarbeiter
                                    fundMitarbeiter = AppSettings.Mitarbeiter.Find(Function(ma) ma.Nummer = row("Nummer").ToString())

                                    If Not IsNothing(fundMitarbeiter) Then
                                        strTooltipText = strTooltipText & fundMitarbeiter.Name1 & " am: " & itemMA1.Datum.ToString("dd.MM.yy") & vbCrLf
                                    End If
                                End If

                            Next
                        End If
                    End If

                End If
            Next

            ' The tooltip text is replaced on every run, so entries from an earlier range do not
            ' remain.
            If strTooltipText.Length > 0 Then
                radmnuitmInfo.ToolTip = "folgende Mitarbeiter wurden mehrfach zugeordnet:" & vbCrLf & vbCrLf & strTooltipText
                radmnuitmInfo.Visibility = Windows.Visibility.Visible
            Else
                radmnuitmInfo.Visibility = Windows.Visibility.Collapsed
            End If

            Dim strBeschriftung As String
            strBeschriftung = "Mitarbeiterauslastung in Prozent" & " (" & "Zeitraum: " & pdatStart.ToString("dd.MM.yy") & "-" & pdatEnde.ToString("dd.MM.yy") & ")"

            If intAnzahlTage > 0 Then
                ' The chart gets the unrounded average: days with 25, 50 and 0 give 75 / 3 = 25.
                SetChartDataAuslastungBeobachtungszeitraum(intAuslastungBeobachtungszeitraum / intAnzahlTage, strBeschriftung)

                ' Above 100 the slider is capped at 100 and turns red, while the label still shows
                ' the real rounded value, e.g. 130%. Up to 100 the slider shows the value in
                ' green.
                If Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0) > 100 Then
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Value = 100
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Foreground = New SolidColorBrush(Colors.Red)
                    Me.Kolonnenplanung.lblAuslastungKolonnen.Content = Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0).ToString() & "%"
                Else
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Value = Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0)
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Foreground = New SolidColorBrush(Colors.Green)
                    Me.Kolonnenplanung.lblAuslastungKolonnen.Content = Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0).ToString() & "%"
                End If

            Else
                ' With no counted day, the chart and slider show 0, while the label text and
                ' slider colour keep whatever they showed before.
                SetChartDataAuslastungBeobachtungszeitraum(0, strBeschriftung)
                Me.Kolonnenplanung.radsldAuslastungKolonnen.Value = 0
            End If


            'Auslastungsliste kolmplett speichern
            MitarbeiterAuslastung.MitarbeiterAuslastungDatum = listMitarbeiterAuslastungTage

        Catch ex As Exception
            ' A failure only shows a message box. The slider, tooltip and chart may already be
            ' partly updated, and the stored day list keeps its previous value because the
            ' assignment above is skipped.
            System.Windows.MessageBox.Show(Me, "Fehler: " + ex.Message + " in Modul:Main.AuslastungUpdate()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Gives the same kind of result as _AuslastungUpdate but walks the day list. It reads every
    ''' Typ 0 row of each day and decides per row whether it counts, rather than walking the given
    ''' phases. The headcount divisor counts only employees without an exit date before pdatStart
    ''' and has no company default.
    ''' </summary>
    Sub AuslastungUpdatePro(ByVal pProjektÜbersichtBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), ByVal pdatStart As DateTime, ByVal pdatEnde As DateTime)

        Dim intTyp As Integer = 0
        Try
            ''max Mitarbeiteranzahl für Beobachtungszeitraum ermitteln

            Dim intMitarbeiteranzahl As Integer = 0

            ' An employee whose DatumAustritt lies before pdatStart is left out, while one leaving
            ' during the range counts for the whole range. With no loaded employees the divisor
            ' stays 0 and every day keeps 0%.
            If AppSettings.Mitarbeiter.Count > 0 Then

                For Each itemMA As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter

                    Dim tbValid As Boolean = True

                    If Not IsNothing(itemMA.DatumAustritt) Then
                        If itemMA.DatumAustritt < pdatStart Then
                            tbValid = False
                        End If
                    End If

                    If tbValid Then
                        intMitarbeiteranzahl = intMitarbeiteranzahl + 1
                    End If

                Next

            End If

            ' Built exactly as in _AuslastungUpdate: one zeroed entry per calendar day, both ends
            ' included.
            Dim listMitarbeiterAuslastungTage As New List(Of MitarbeiterAuslastungDatum)
            Dim datTag As DateTime
            datTag = pdatStart
            Do Until datTag > pdatEnde
                Dim objMA As New MitarbeiterAuslastungDatum
                objMA.Datum = datTag
                objMA.AnzahlMitarbeiter = 0
                objMA.AuslastungTag = 0
                objMA.MitarbeiterPersNr = ""
                objMA.MitarbeiterMehrfachzuordnung = ""
                listMitarbeiterAuslastungTage.Add(objMA)
                datTag = DateAdd(DateInterval.Day, 1, datTag)
            Loop

            'Mitarbeiteranzahl je Tag ermitteln
            Dim dsProjektDataBaustellen As DataSet
            Dim fileDirectory = ""
            dsProjektDataBaustellen = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum(fileDirectory, "", False, pdatStart, pdatEnde, True, True)
            ' Each day's rows are processed on their own, and aktMA holds only the numbers already
            ' counted for that day.
            For Each az As MitarbeiterAuslastungDatum In listMitarbeiterAuslastungTage
                datTag = az.Datum
                Dim foundrows() As DataRow = dsProjektDataBaustellen.Tables(0).Select("Typ = " + intTyp.ToString() + " AND Datum = '" + datTag.ToString("dd.MM.yyyy") + "'")
                If foundrows.Length > 0 Then
                    Dim iMAFound As Integer = 0
                    Dim aktMA As New List(Of String)
                    For Each row As DataRow In foundrows
                        ' Rows without a personnel number are ignored.
                        If Not IsDBNull(row("Nummer")) Then
                            Dim strPersNr As String = row("Nummer")

                            Dim resultFremdleistung As Boolean = False
                            Dim strBZPGUID As String = ""
                            Dim objBauPhase As CommonPlanBZP.DataObjects.Bauphase
                            ' The phase is looked up by BZPGUID in
                            ' AppSettings.ProjektÜbersichtBauphasen. A row without a BZPGUID, or
                            ' with one that is not found, is counted; only a found phase flagged
                            ' Fremdleistung is excluded.
                            If Not IsDBNull(row("BZPGUID")) Then
                                strBZPGUID = row("BZPGUID").ToString
                                objBauPhase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(bp) bp.BZPGUID = strBZPGUID)
                                If Not IsNothing(objBauPhase) Then
                                    If objBauPhase.Fremdleistung = True Then
                                        resultFremdleistung = True
                                    End If
                                End If
                            End If

                            If resultFremdleistung = False Then
                                ' 9999 is counted on every row and is never added to the day list
                                ' or recorded as a double booking.
                                If strPersNr = "9999" Then
                                    az.AnzahlMitarbeiter = az.AnzahlMitarbeiter + 1
                                Else
                                    ' A number seen for the first time that day is counted and
                                    ' appended to MitarbeiterPersNr, and a repeat is added once to
                                    ' MitarbeiterMehrfachzuordnung. Example: rows 101, 102, 101,
                                    ' 9999, 9999 give count 4, list 101;102 and double booking
                                    ' 101, which is 40% with 10 employees.
                                    If aktMA.IndexOf(strPersNr) < 0 Then
                                        aktMA.Add(strPersNr)
                                        az.AnzahlMitarbeiter = az.AnzahlMitarbeiter + 1
                                        If az.MitarbeiterPersNr.ToString.Length > 0 Then
                                            az.MitarbeiterPersNr = az.MitarbeiterPersNr & ";"
                                        End If
                                        az.MitarbeiterPersNr = az.MitarbeiterPersNr & strPersNr
                                    Else
                                        'Erfassung bei mehrfacheinsatz
                                        Dim bAddMehrfacheinsatz As Boolean = True
                                        If Not String.IsNullOrEmpty(az.MitarbeiterMehrfachzuordnung) Then
                                            If Array.IndexOf(az.MitarbeiterMehrfachzuordnung.ToString.Split(";"c), strPersNr) >= 0 Then
                                                bAddMehrfacheinsatz = False
                                            End If
                                        End If

                                        If bAddMehrfacheinsatz = True Then
                                            If Not String.IsNullOrEmpty(az.MitarbeiterMehrfachzuordnung) Then
                                                az.MitarbeiterMehrfachzuordnung = az.MitarbeiterMehrfachzuordnung & ";"
                                            End If
                                            az.MitarbeiterMehrfachzuordnung = az.MitarbeiterMehrfachzuordnung & row("Nummer")
                                        End If

                                    End If
                                End If
                            End If

                        End If
                    Next

                    ' Days with no rows, or a zero divisor, keep AuslastungTag at 0.
                    If intMitarbeiteranzahl > 0 Then
                        az.AuslastungTag = Math.Round(Math.Round((az.AnzahlMitarbeiter * 100) / intMitarbeiteranzahl, 0))
                    End If

                End If
            Next


            Dim intAnzahlTage As Integer = 0
            Dim intAuslastungBeobachtungszeitraum As Integer = 0
            Dim strTooltipText As String
            strTooltipText = String.Empty
            For Each itemMA As MitarbeiterAuslastungDatum In listMitarbeiterAuslastungTage

                'Feiertage und sonstige Tage nicht in die Auslastungsberechnung einbeziehen
                If itemMA.Datum >= pdatStart AndAlso
                    itemMA.Datum <= pdatEnde Then

                    ' Same rule as in _AuslastungUpdate: only Monday to Friday days that are not
                    ' holidays enter the average and the tooltip.
                    Dim tbValid As Boolean = False
                    If DateAndTime.Weekday(itemMA.Datum) <> FirstDayOfWeek.Saturday AndAlso DateAndTime.Weekday(itemMA.Datum) <> FirstDayOfWeek.Sunday AndAlso
                         PlanBZPData.IsFeiertag(itemMA.Datum) = False Then

                        tbValid = True
                    End If

                    If tbValid Then
                        intAnzahlTage = intAnzahlTage + 1
                        intAuslastungBeobachtungszeitraum = intAuslastungBeobachtungszeitraum + itemMA.AuslastungTag

                        ' Tooltip lines come from the double bookings recorded above, one per
                        ' listed number found in AppSettings.Mitarbeiter. Numbers that are not
                        ' found add no line.
                        If Not String.IsNullOrEmpty(itemMA.MitarbeiterMehrfachzuordnung) Then
                            Dim arrMehrfach() As String = itemMA.MitarbeiterMehrfachzuordnung.ToString.Split(";"c)
                            For Each itemMehrfach As String In arrMehrfach
                                Dim fundMitarbeiter As DataObjects.Mitarbeiter = Nothing
                                fundMitarbeiter = AppSettings.Mitarbeiter.Find(Function(ma) ma.Nummer = itemMehrfach)
                                If Not IsNothing(fundMitarbeiter) Then
                                    strTooltipText = strTooltipText & fundMitarbeiter.Name1 & " am: " & itemMA.Datum.ToString("dd.MM.yy") & vbCrLf
                                End If
                            Next
                        End If

                    End If
                End If
            Next

            ' The tooltip text is replaced on every run, and the menu item is hidden when no
            ' double booking was found.
            If strTooltipText.Length > 0 Then
                radmnuitmInfo.ToolTip = "folgende Mitarbeiter wurden mehrfach zugeordnet:" & vbCrLf & vbCrLf & strTooltipText
                radmnuitmInfo.Visibility = Windows.Visibility.Visible
            Else
                radmnuitmInfo.Visibility = Windows.Visibility.Collapsed
            End If

            Dim strBeschriftung As String
            strBeschriftung = "Mitarbeiterauslastung in Prozent" & " (" & "Zeitraum: " & pdatStart.ToString("dd.MM.yy") & "-" & pdatEnde.ToString("dd.MM.yy") & ")"

            ' Same display rules as in _AuslastungUpdate: the chart gets the unrounded average,
            ' and the slider is capped at 100 and turns red above it.
            If intAnzahlTage > 0 Then
                SetChartDataAuslastungBeobachtungszeitraum(intAuslastungBeobachtungszeitraum / intAnzahlTage, strBeschriftung)

                If Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0) > 100 Then
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Value = 100
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Foreground = New SolidColorBrush(Colors.Red)
                    Me.Kolonnenplanung.lblAuslastungKolonnen.Content = Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0).ToString() & "%"
                Else
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Value = Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0)
                    Me.Kolonnenplanung.radsldAuslastungKolonnen.Foreground = New SolidColorBrush(Colors.Green)
                    Me.Kolonnenplanung.lblAuslastungKolonnen.Content = Math.Round(intAuslastungBeobachtungszeitraum / intAnzahlTage, 0).ToString() & "%"
                End If

            Else
                SetChartDataAuslastungBeobachtungszeitraum(0, strBeschriftung)
                Me.Kolonnenplanung.radsldAuslastungKolonnen.Value = 0
            End If


            'Auslastungsliste kolmplett speichern
            MitarbeiterAuslastung.MitarbeiterAuslastungDatum = listMitarbeiterAuslastungTage

        Catch ex As Exception
            ' Errors are reported with the same module text as in _AuslastungUpdate. The stored
            ' day list is only replaced when the whole method succeeds.
            System.Windows.MessageBox.Show(Me, "Fehler: " + ex.Message + " in Modul:Main.AuslastungUpdate()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally

        End Try
    End Sub

#End Region

End Class
