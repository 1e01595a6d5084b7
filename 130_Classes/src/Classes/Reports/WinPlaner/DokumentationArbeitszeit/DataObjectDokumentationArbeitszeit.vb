' Builds the rows of a monthly working-time documentation report, one object per employee, day of
' month and wage type, with arrival and departure times, hours, time type, project and remarks.
' The shared function first loads employees and wage types into lookup lists and reads the
' region's holidays from the company address. It then turns each filled hour column of the month's
' wage value rows into a report object. On SQL databases it merges in standard-project entries,
' and finally adds an empty row for every day of the month that an employee has no entry for.
' Errors are shown in a message box, and an empty list is returned.
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Data.Repositories
Imports Classes.DataClasses
Imports System.Data
Imports System.Windows

Namespace Classes.Reports.WinPlaner.DokumentationArbeitszeit

    ''' <summary>
    ''' One report row; instances are only created and filled by
    ''' GetDataReportDokumentationArbeitszeit, which also decides the text and zero values described
    ''' on the fields below.
    ''' </summary>
    Public Class DataObjectDokumentationArbeitszeit
        Private _Nummer As String
        Private _Name As String
        ''' <summary>
        ''' Day of the month (1 to the month's last day), not a full date; year and month come from
        ''' the function's parameters.
        ''' </summary>
        Private _Tag As Integer
        ''' <summary>
        ''' Arrival time as a 24-hour "HH:mm" string, or empty when no time was recorded or the
        ''' times were cleared.
        ''' </summary>
        Private _ZeitKommt As String
        Private _ZeitGeht As String
        Private _ZeitArt As String
        ''' <summary>
        ''' Worked hours of one hour column; set to 0 when the wage type has StundenNichtRechnen
        ''' set, and for project-only and filler rows.
        ''' </summary>
        Private _Stunden As Double
        Private _LohnArt As String
        Private _LohnArtNummer As String
        ''' <summary>
        ''' Short designation of the standard project; empty unless the project section of the
        ''' function sets it.
        ''' </summary>
        Private _StdPrj As String
        ''' <summary>
        ''' Initialised here and exposed read-only, so the function adds holiday names, activity
        ''' texts and project designations directly to this list; each add is guarded by Contains,
        ''' so one row holds no duplicate remarks.
        ''' </summary>
        Private _Bemerkungen As List(Of String) = New List(Of String)
        ''' <summary>
        ''' Project number taken from the wage value row; the project section looks for the value
        ''' "99999999" here to merge its entries into existing rows.
        ''' </summary>
        Private _PrjNr As String

        Public Property Nummer As String
            Get
                Return Me._Nummer
            End Get
            Set(value As String)
                Me._Nummer = value
            End Set
        End Property

        Public Property Name As String
            Get
                Return Me._Name
            End Get
            Set(value As String)
                Me._Name = value
            End Set
        End Property

        Public Property Tag As Integer
            Get
                Return Me._Tag
            End Get
            Set(value As Integer)
                Me._Tag = value
            End Set
        End Property

        Public Property ZeitKommt As String
            Get
                Return Me._ZeitKommt
            End Get
            Set(value As String)
                Me._ZeitKommt = value
            End Set
        End Property

        Public Property ZeitGeht As String
            Get
                Return Me._ZeitGeht
            End Get
            Set(value As String)
                Me._ZeitGeht = value
            End Set
        End Property

        Public Property ZeitArt As String
            Get
                Return Me._ZeitArt
            End Get
            Set(value As String)
                Me._ZeitArt = value
            End Set
        End Property

        Public Property Stunden As Double
            Get
                Return Me._Stunden
            End Get
            Set(value As Double)
                Me._Stunden = value
            End Set
        End Property

        Public Property LohnArt As String
            Get
                Return Me._LohnArt
            End Get
            Set(value As String)
                Me._LohnArt = value
            End Set
        End Property

        Public Property LohnArtNummer As String
            Get
                Return Me._LohnArtNummer
            End Get
            Set(value As String)
                Me._LohnArtNummer = value
            End Set
        End Property

        Public Property StdPrj As String
            Get
                Return Me._StdPrj
            End Get
            Set(value As String)
                Me._StdPrj = value
            End Set
        End Property

        Public ReadOnly Property Bemerkungen As List(Of String)
            Get
                Return Me._Bemerkungen
            End Get
        End Property

        Public Property PrjNr() As String
            Get
                Return Me._PrjNr
            End Get
            Set(ByVal value As String)
                Me._PrjNr = value
            End Set
        End Property

        ''' <summary>
        ''' Expects pintMonat from 1 to 12 and a non-Nothing number array; an empty array adds no
        ''' employee filter, so every employee with data in the month is included. Data rows come
        ''' first in the result and filler rows are appended after them, so the list is not ordered
        ''' by day and callers must sort it themselves.
        ''' </summary>
        Public Shared Function GetDataReportDokumentationArbeitszeit(pDA As DataAccess, pintJahr As Integer, pintMonat As Integer, parrSelMitarbNummern() As String) As List(Of DataObjectDokumentationArbeitszeit)
            Dim result As New List(Of DataObjectDokumentationArbeitszeit)
            Try
                Dim objReportDaz As DataObjectDokumentationArbeitszeit
                Dim listAbzug As New List(Of DataObjectDokumentationArbeitszeit)
                Dim listMitarb As New List(Of Dictionary(Of String, Object))
                ' All employees are loaded, not only the selected ones, so the project section can
                ' look up a name by employee number.
                Dim strSQL As String = "SELECT RecordNr, Name1, Nummer FROM " & pDA.GetFullTableName("SMitarb", "Stammdaten")
                Dim dsData As DataSet = pDA.DBSelectDS("SMitarb", strSQL, Nothing)
                For Each drCurr As DataRow In dsData.Tables(0).Rows
                    Dim dcZeile As New Dictionary(Of String, Object)
                    dcZeile.Add("RecordNr", DataAccess.CInt(drCurr("RecordNr")))
                    dcZeile.Add("Name1", DataAccess.CStr(drCurr("Name1")))
                    dcZeile.Add("Nummer", DataAccess.CStr(drCurr("Nummer")))
                    listMitarb.Add(dcZeile)
                Next
                Dim listLA As New List(Of Dictionary(Of String, Object))
                ' Wage types are cached once and looked up by RecordNr for every hour column,
                ' instead of being joined in the main query.
                strSQL = "Select RecordNr, Bezeichnung, Nummer, LohnartTyp, StundenNichtRechnen From " & pDA.GetFullTableName("Nachka", "Lohnarten")
                dsData = pDA.DBSelectDS("Nachka", strSQL, Nothing)
                For Each drCurr As DataRow In dsData.Tables(0).Rows
                    Dim dcZeile As New Dictionary(Of String, Object)
                    dcZeile.Add("RecordNr", DataAccess.CInt(drCurr("RecordNr")))
                    dcZeile.Add("Bezeichnung", DataAccess.CStr(drCurr("Bezeichnung")))
                    dcZeile.Add("Nummer", DataAccess.CStr(drCurr("Nummer")))
                    dcZeile.Add("LohnartTyp", DataAccess.CInt(drCurr("LohnartTyp")))
                    dcZeile.Add("StundenNichtRechnen", DataAccess.CBool(drCurr("StundenNichtRechnen")))
                    listLA.Add(dcZeile)
                Next
                Dim repFirma As New FirmenAdresseRepository(pDA)
                Dim iMsg As String = ""
                ' The company address supplies the country code, state and postal code used to
                ' choose the holidays; if loading fails, the error is shown and the empty result
                ' is returned before any wage data is read.
                Dim objFirmaAdresse As FirmenAdresse = repFirma.Get(iMsg)
                If Not String.IsNullOrEmpty(iMsg) Then
                    Dim strErrMsg As String = "Fehler beim Laden der Firmen-Adresse aus der Datenbank"
                    CdMsgBox.ShowMsg(strErrMsg, "Fehlermeldung", strErrMsg & vbNewLine & vbNewLine & iMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return result
                End If
                ' Holidays are loaded for pintJahr only, which covers the single requested month.
                Dim ftListe As List(Of Feiertag) = Feiertag.GetFeiertage(objFirmaAdresse.NKZ, objFirmaAdresse.Bundesland, objFirmaAdresse.PLZ, pintJahr)
                Dim parrParNachka As New Dictionary(Of String, Object)
                Dim strTblNachkaLW As String = pDA.GetFullTableName("Nachka", "Lohnwerte")
                Dim strTblMitarbStamm As String = pDA.GetFullTableName("SMitarb", "Stammdaten")
                ' The period is half-open, from day 1 of the month up to but excluding day 1 of
                ' the next month; for month 12, AddMonths rolls the end over to month 1 of the
                ' following year.
                strSQL = "SELECT TblNachkaLW.*, TblMitarbStamm.Name1, TblMitarbStamm.Nummer FROM " & strTblNachkaLW & " As TblNachkaLW " _
                       & "INNER JOIN " & strTblMitarbStamm & " As TblMitarbStamm ON TblNachkaLW.MitarbeiterRecNr = TblMitarbStamm.RecordNr " _
                       & "WHERE (Datum >= @ZeitraumStart AND Datum < @ZeitraumEnde)"
                parrParNachka.Add("ZeitraumStart", DateSerial(pintJahr, pintMonat, 1))
                parrParNachka.Add("ZeitraumEnde", DateSerial(pintJahr, pintMonat, 1).AddMonths(1))
                ' Appends one numbered parameter per selected employee inside a single bracketed
                ' OR group; with two numbers the result is " AND (Nummer = @MitarbNummer1 OR
                ' Nummer = @MitarbNummer2)", and with one it is " AND (Nummer = @MitarbNummer1)".
                For intCount As Integer = 0 To parrSelMitarbNummern.Count - 1
                    If (intCount <= 0) Then
                        strSQL &= " AND ("
                    End If
                    If (intCount > 0) Then
                        strSQL &= " OR "
                    End If
                    strSQL &= "Nummer = @MitarbNummer" & (intCount + 1).ToString
                    If (intCount >= parrSelMitarbNummern.Count - 1) Then
                        strSQL &= ")"
                    End If
                    parrParNachka.Add("MitarbNummer" & (intCount + 1).ToString, parrSelMitarbNummern(intCount))
                Next
                ' The ordering decides the order in which employees first appear in
                ' listMitarbNummern and the order of the data rows in the result.
                strSQL &= " ORDER BY MitarbeiterRecNr, Datum"
                dsData = pDA.DBSelectDS("Nachka", strSQL, parrParNachka)
                ' Parallel lists: the name at index i belongs to the number at index i, so both
                ' must always be added together, as the filler loop reads them by the same index.
                Dim listMitarbNummern As New List(Of String)
                Dim listMitarbNamen As New List(Of String)
                Dim strPrjNr As String = ""

                For Each drCurr As DataRow In dsData.Tables(0).Rows
                    Dim strMitarbNummer As String = DataAccess.CStr(drCurr("Nummer"))
                    Dim strMitarbName As String = DataAccess.CStr(drCurr("Name1"))
                    strPrjNr = DataAccess.CStr(drCurr("PrjNr"))
                    If listMitarbNummern.IndexOf(strMitarbNummer) < 0 Then
                        '- neuer Mitarbeiter
                        listMitarbNummern.Add(strMitarbNummer)
                        listMitarbNamen.Add(strMitarbName)
                    End If
                    ' A missing date falls back to the literal date, whose day is 1, so such rows
                    ' land on day 1.
                    Dim datCurr As Date = If(DataAccess.CDate(drCurr("Datum")), #1/1/1900#)
                    Dim intTag As Integer = DatePart(DateInterval.Day, datCurr)
                    ' Each wage value row holds ten pairs of Stunden_n and LohnartRecNr_n columns;
                    ' every non-zero pair becomes its own report object, so one row can give up to
                    ' ten objects with the same day and times.
                    For iSpaltennr As Integer = 1 To 10
                        Dim dblStunden As Double = DataAccess.CDbl(drCurr("Stunden_" & iSpaltennr.ToString))
                        If dblStunden = 0 Then
                            ' => keine Std
                            Continue For
                        End If
                        '--- Stunden vorhanden => in Array Übertragen
                        Dim strTimeFrom As String = String.Empty
                        Dim strTimeUntil As String = String.Empty
                        If Not IsDBNull(drCurr("ZeitKommt")) Then
                            ' Only the time of day is kept, formatted as 24-hour "HH:mm".
                            strTimeFrom = CDate(drCurr("ZeitKommt")).ToString("HH:mm")
                        End If
                        If Not IsDBNull(drCurr("ZeitGeht")) Then
                            strTimeUntil = CDate(drCurr("ZeitGeht")).ToString("HH:mm")
                        End If
                        ' Both times at midnight are treated as no times recorded; if only one is
                        ' midnight, for example 00:00 to 08:00, both are kept.
                        If strTimeFrom = "00:00" AndAlso strTimeUntil = "00:00" Then
                            strTimeFrom = String.Empty
                            strTimeUntil = String.Empty
                        End If
                        Dim intLohnartRecNr As Integer = DataAccess.CInt(drCurr("LohnartRecNr_" & iSpaltennr.ToString))
                        ' Hour columns whose wage type record number is not in listLA are skipped,
                        ' so their hours do not appear in the report.
                        Dim objFindLohnart As Dictionary(Of String, Object) = listLA.FirstOrDefault(Function(d) CInt(d("RecordNr")) = intLohnartRecNr)
                        If IsNothing(objFindLohnart) Then
                            Continue For
                        End If
                        Dim strLohnartBezeichnung As String = CStr(objFindLohnart("Bezeichnung"))
                        Dim strLohnartNummer As String = CStr(objFindLohnart("Nummer"))
                        Dim intLohnartTyp As Integer = CInt(objFindLohnart("LohnartTyp"))
                        Dim blnVgStunden As Boolean = CBool(objFindLohnart("StundenNichtRechnen"))
                        Dim taetigkeit As String = DataAccess.CStr(drCurr("Taetigkeit"))
                        Dim taetigkeit2 As String = DataAccess.CStr(drCurr("Taetigkeit2"))
                        ' Taetigkeit2 is used as the remark only when Taetigkeit is empty.
                        If String.IsNullOrEmpty(taetigkeit) Then
                            If Not String.IsNullOrEmpty(taetigkeit2) Then
                                taetigkeit = taetigkeit2
                            End If
                        End If
                        ' Entries imported from the app with "+" in Taetigkeit2 lose their times,
                        ' but their hours stay.
                        If taetigkeit2.Trim = "+" Then
                            If Not IsDBNull(drCurr("ImpoZeitApp")) AndAlso CBool(drCurr("ImpoZeitApp")) Then
                                ' - Wert wurde aus der App importiert
                                ' => Bei APP-Einträgen mit "+" werden immer 0 übernommen
                                strTimeFrom = String.Empty
                                strTimeUntil = String.Empty
                            End If
                        End If
                        ' StdPrj starts empty here and may be set later by the project section if
                        ' a project entry matches this object.
                        objReportDaz = New DataObjectDokumentationArbeitszeit With {.Nummer = strMitarbNummer, .Name = strMitarbName, .Tag = intTag,
                            .ZeitKommt = strTimeFrom, .ZeitGeht = strTimeUntil, .ZeitArt = Nachka_Lohnart.GetLohnartTypKuerzel(intLohnartTyp),
                            .LohnArt = strLohnartBezeichnung, .LohnArtNummer = strLohnartNummer,
                            .Stunden = If(blnVgStunden, 0, dblStunden),
                            .PrjNr = strPrjNr,
                            .StdPrj = String.Empty}
                        ' The holiday name is added before the activity text, so it comes first in
                        ' the remarks when both exist.
                        Dim objFeiertag As Feiertag = ftListe.FirstOrDefault(Function(ft) ft.Datum.Date = datCurr.Date)
                        If Not IsNothing(objFeiertag) Then If Not objReportDaz.Bemerkungen.Contains(objFeiertag.Bezeichnung) Then objReportDaz.Bemerkungen.Add(objFeiertag.Bezeichnung)
                        If Not String.IsNullOrEmpty(taetigkeit) Then
                            If Not objReportDaz.Bemerkungen.Contains(taetigkeit) Then objReportDaz.Bemerkungen.Add(taetigkeit)
                        End If
                        listAbzug.Add(objReportDaz)
                    Next
                Next
                '-------------------------------------------- Projektstunden einlesen -------------------------------------------
                If pDA.DBType = DataAccess.EnumDBType.SQL AndAlso pDA.GetTableExists("Plan", "Projektdaten") AndAlso pDA.GetTableExists("Plan_BZP", "ProjekteStandard") Then
                    ' The same parameter names are added again below, so the dictionary must be
                    ' emptied first or Add would fail on duplicate keys.
                    parrParNachka.Clear()
                    Dim strTblPrjDat As String = pDA.GetFullTableName("Plan", "Projektdaten")
                    Dim strTblPrjStd As String = pDA.GetFullTableName("Plan_BZP", "ProjekteStandard")
                    Dim strTblNachkaLohnart As String = pDA.GetFullTableName("Nachka", "Lohnarten")

                    strSQL = "SELECT TblPrjDaten.PrjNr, TblPrjDaten.Datum, TblPrjDaten.FM_Index, TblPrjDaten.Nummer, TblPrjDaten.StdPrjIndex, "
                    strSQL &= "TblPrjStd.Bezeichnung AS StdPrjBez, TblPrjStd.KurzBezeichnung AS StdPrjKurzBez, TblPrjStd.LA_Nummer, TblNachkaLA.Bezeichnung, TblNachkaLA.LohnartTyp "
                    strSQL &= "FROM " & strTblPrjDat & " As TblPrjDaten INNER JOIN " & strTblPrjStd & " As TblPrjStd ON TblPrjDaten.StdPrjIndex = TblPrjStd.StdPrjIndex "
                    ' LEFT JOIN keeps standard-project entries whose wage type number has no
                    ' match; those come back without a wage type designation or type.
                    strSQL &= "LEFT JOIN  " & strTblNachkaLohnart & " As TblNachkaLA ON TblNachkaLA.Nummer = TblPrjStd.LA_Nummer "
                    strSQL &= "WHERE (Datum >= @ZeitraumStart AND Datum < @ZeitraumEnde) AND (PrjNr = @StdPrjNr)"
                    parrParNachka.Add("ZeitraumStart", DateSerial(pintJahr, pintMonat, 1))
                    parrParNachka.Add("ZeitraumEnde", DateSerial(pintJahr, pintMonat, 1).AddMonths(1))
                    ' Only entries of project number "99999999" are read, the same value the merge
                    ' lookup below searches for.
                    parrParNachka.Add("StdPrjNr", "99999999")
                    ' Same numbered OR filter as the wage value query, applied to the project
                    ' table's employee number.
                    For intCount As Integer = 0 To parrSelMitarbNummern.Count - 1
                        If (intCount <= 0) Then
                            strSQL &= " AND ("
                        End If
                        If (intCount > 0) Then
                            strSQL &= " OR "
                        End If
                        strSQL &= "TblPrjDaten.Nummer = @MitarbNummer" & (intCount + 1).ToString
                        If (intCount >= parrSelMitarbNummern.Count - 1) Then
                            strSQL &= ")"
                        End If
                        parrParNachka.Add("MitarbNummer" & (intCount + 1).ToString, parrSelMitarbNummern(intCount))
                    Next
                    dsData = pDA.DBSelectDS("Plan", strSQL, parrParNachka)
                    For Each drCurr As DataRow In dsData.Tables(0).Rows
                        Dim datCurr As Date = If(DataAccess.CDate(drCurr("Datum")), #1/1/1900#)
                        Dim intTag As Integer = DatePart(DateInterval.Day, datCurr)
                        Dim strMitarbNummer As String = DataAccess.CStr(drCurr("Nummer"))
                        Dim strStdPrjBez As String = DataAccess.CStr(drCurr("StdPrjKurzBez"))
                        Dim strPrjBez As String = DataAccess.CStr(drCurr("StdPrjBez"))
                        '- Stunden vorhanden => in Array Übertragen
                        Dim strLohnartNummer As String = DataAccess.CStr(drCurr("LA_Nummer"))
                        Dim strLohnartBezeichnung As String = DataAccess.CStr(drCurr("Bezeichnung"))
                        Dim strStdPrjNr As String = DataAccess.CStr(drCurr("PrjNr"))
                        Dim intLohnartTyp As Integer = DataAccess.CInt(drCurr("LohnartTyp"))
                        ' Project entries whose employee number is not in the employee table are
                        ' skipped.
                        Dim objFindMitarb As Dictionary(Of String, Object) = listMitarb.FirstOrDefault(Function(d) CStr(d("Nummer")) = strMitarbNummer)
                        If Not IsNothing(objFindMitarb) Then
                            ' An employee with project entries but no wage value rows is
                            ' registered here, so they also get filler rows for the rest of the
                            ' month.
                            If listMitarbNummern.IndexOf(strMitarbNummer) < 0 Then
                                '- neuer Mitarbeiter
                                listMitarbNummern.Add(strMitarbNummer)
                                listMitarbNamen.Add(CStr(objFindMitarb.Item("Name1")))
                            End If
                            ' Merges into an existing object with the same employee, day and wage
                            ' type number whose PrjNr is "99999999"; objects from wage rows match
                            ' only if their row carried that project number, otherwise a new
                            ' object with zero hours and no times is created.
                            objReportDaz = listAbzug.FirstOrDefault(Function(daz) daz.PrjNr = "99999999" And
                                                daz.LohnArtNummer = strLohnartNummer And daz.Nummer = strMitarbNummer And daz.Tag = intTag)
                            If IsNothing(objReportDaz) Then
                                objReportDaz = New DataObjectDokumentationArbeitszeit With {.Nummer = strMitarbNummer, .Name = CStr(objFindMitarb.Item("Name1")), .Tag = intTag,
                                            .PrjNr = strStdPrjNr, .LohnArtNummer = strLohnartNummer, .LohnArt = strLohnartBezeichnung, .ZeitKommt = String.Empty, .ZeitGeht = String.Empty,
                                            .ZeitArt = Nachka_Lohnart.GetLohnartTypKuerzel(intLohnartTyp), .Stunden = 0}
                                Dim objFeiertag As Feiertag = ftListe.FirstOrDefault(Function(ft) ft.Datum.Date = datCurr.Date)
                                If Not IsNothing(objFeiertag) Then If Not objReportDaz.Bemerkungen.Contains(objFeiertag.Bezeichnung) Then objReportDaz.Bemerkungen.Add(objFeiertag.Bezeichnung)
                                listAbzug.Add(objReportDaz)
                            End If
                            ' The long project designation goes into the remarks, while StdPrj
                            ' gets the short one; if several entries hit the same object, the last
                            ' one's short designation remains.
                            If Not String.IsNullOrEmpty(strPrjBez) Then If Not objReportDaz.Bemerkungen.Contains(strPrjBez) Then objReportDaz.Bemerkungen.Add(strPrjBez)
                            objReportDaz.StdPrj = strStdPrjBez
                        End If
                    Next
                End If

                ' Adds a row for every day of the month on which an employee has no object, so the
                ' report shows each day.
                Dim intLastdayOftheMonth As Integer = Date.DaysInMonth(pintJahr, pintMonat)
                For intMitarbCurrIndex As Integer = 0 To listMitarbNummern.Count - 1
                    For iTag As Integer = 1 To intLastdayOftheMonth
                        Dim datCurr As Date = DateSerial(pintJahr, pintMonat, iTag)
                        ' A day counts as covered by any object for that employee and day,
                        ' whatever its wage type.
                        If IsNothing(listAbzug.Find(Function(fc) fc.Nummer = listMitarbNummern.Item(intMitarbCurrIndex) And fc.Tag = iTag)) Then
                            ' - für den Aktuellen Mitarbeiter ist kein Eintrag
                            ' => ergänzen
                            objReportDaz = New DataObjectDokumentationArbeitszeit With {.Nummer = listMitarbNummern.Item(intMitarbCurrIndex), .Name = listMitarbNamen.Item(intMitarbCurrIndex), .Tag = iTag,
                                            .ZeitKommt = String.Empty, .ZeitGeht = String.Empty, .ZeitArt = String.Empty, .LohnArt = String.Empty, .LohnArtNummer = String.Empty, .StdPrj = String.Empty,
                                            .Stunden = 0, .PrjNr = String.Empty}
                            Dim objFeiertag As Feiertag = ftListe.FirstOrDefault(Function(ft) ft.Datum.Date = datCurr.Date)
                            If Not IsNothing(objFeiertag) Then If Not objReportDaz.Bemerkungen.Contains(objFeiertag.Bezeichnung) Then objReportDaz.Bemerkungen.Add(objFeiertag.Bezeichnung)
                            listAbzug.Add(objReportDaz)
                        End If
                    Next
                Next
                ' The result is set only after every step has succeeded; any exception before this
                ' leaves the initial empty list.
                result = listAbzug
            Catch ex As Exception
                ' Exceptions are shown to the user rather than passed on, so callers only see an
                ' empty list.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Finally
                ' Also runs on the early return after a failed company address load.
                pDA.DisposeAllJETDBConnections()
            End Try
            Return result
        End Function

    End Class
End Namespace
