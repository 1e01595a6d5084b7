' Builds the rows of a monthly list with one row per employee and day, from wage-value records of
' the month and, where available, from planning project data. GetDataReportZollListe loads
' employees, wage types, the company address and its holidays, then reads the month's wage values
' for the selected employee numbers. It sums them per day into hours, pause hours, an
' earliest-begin/latest-end window and distinct remarks. On SQL databases that have both planning
' tables, it adds rows for employees with standard-project entries and adds the project
' descriptions as remarks. Load errors and exceptions are shown in a message box, and the method
' then returns an empty list.
Imports System.Windows
Imports Common.VB.Dialogs

Namespace Classes.Reports.WinPlaner.ZollListe
    ''' <summary>
    ''' One row of the list: one employee on one day. Beginn and Ende use 1900-01-01 as the "no time
    ''' found" marker, and Dauer and Pause are hour sums filled in by GetDataReportZollListe.
    ''' </summary>
    Public Class DataObjectZollListe
        Private _Name1 As String
        Private _Nummer As String
        Private _TagNr As Integer
        Private _Beginn As Date
        Private _Ende As Date
        ''' <summary>
        ''' Dauer includes pause-type hours. Pause is tracked separately and is not subtracted from
        ''' Dauer here.
        ''' </summary>
        Private _Dauer As Double
        Private _Pause As Double
        ''' <summary>
        ''' Each instance gets its own list. Callers check Contains before adding, so the remarks
        ''' stay distinct.
        ''' </summary>
        Private _Bemerkungen As New List(Of String)

        Public Property Name1() As String
            Get
                Return Me._Name1
            End Get
            Set(value As String)
                Me._Name1 = value
            End Set
        End Property
        Public Property Nummer() As String
            Get
                Return Me._Nummer
            End Get
            Set(value As String)
                Me._Nummer = value
            End Set
        End Property
        ''' <summary> int = 1...31 </summary>
        Public Property TagNr() As Integer
            Get
                Return Me._TagNr
            End Get
            Set(value As Integer)
                Me._TagNr = value
            End Set
        End Property
        ''' <summary> Beginn der Kern-Kommt-Zeit </summary>
        Public Property Beginn() As Date
            Get
                Return Me._Beginn
            End Get
            Set(value As Date)
                Me._Beginn = value
            End Set
        End Property
        ''' <summary> Ende der Kern-Geht-Zeit </summary>
        Public Property Ende() As Date
            Get
                Return Me._Ende
            End Get
            Set(value As Date)
                Me._Ende = value
            End Set
        End Property
        ''' <summary> Anwesenheitsdauer </summary>
        Public Property Dauer() As Double
            Get
                Return Me._Dauer
            End Get
            Set(value As Double)
                Me._Dauer = value
            End Set
        End Property
        ''' <summary> Pause-Dauer </summary>
        Public Property Pause() As Double
            Get
                Return Me._Pause
            End Get
            Set(value As Double)
                Me._Pause = value
            End Set
        End Property
        ''' <summary>
        ''' Read-only only for the reference: callers fill the list in place but cannot replace it.
        ''' </summary>
        Public ReadOnly Property Bemerkungen() As List(Of String)
            Get
                Return Me._Bemerkungen
            End Get
        End Property


        ''' <summary>
        ''' pintJahr/pintMonat select the month. If parrSelMitarbNummern is empty, no employee
        ''' filter is added and all employees with data are included. The result stays an empty list
        ''' unless every step completes.
        ''' </summary>
        Public Shared Function GetDataReportZollListe(ByVal pDA As Global.Common.VB.Classes.DataAccess,
                                                      ByVal pintJahr As Integer, ByVal pintMonat As Integer, ByVal parrSelMitarbNummern() As String) As List(Of DataObjectZollListe)
            ' sMsg is the shared out-message of the repository calls. Each call is checked right
            ' after it returns, so a leftover message cannot affect a later check.
            Dim sMsg As String = ""
            Dim result As New List(Of DataObjectZollListe)

            Try
                ' --- Mitarbeiter laden
                Dim mitarbRepo As New DataClasses.MitarbStammdatenRepository(pDA)
                Dim lstMitarb As List(Of DataClasses.MitarbStammdaten) = mitarbRepo.GetList(sMsg)

                If Not String.IsNullOrEmpty(sMsg) Then
                    Dim sMsgTitle As String = "Fehler beim Laden der Mitarbeiter-Daten." : CdMsgBox.ShowMsg(sMsgTitle, "Fehlermeldung", sMsgTitle & vbNewLine & vbNewLine & sMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    ' Leaving the Try here skips the assignment to result, so the caller receives
                    ' the empty list created above.
                    Exit Try
                End If

                ' --- Nachkalkulations-Lohnarten laden
                Dim lstLohnarten As List(Of DataClasses.Nachka_Lohnart) = DataClasses.Nachka_Lohnart.GetLohnarten(pDA)

                ' --- Firmen-Adresse laden und danach Feiertage des Jahres
                Dim firmaAdrRepo As New Global.Common.VB.Data.Repositories.FirmenAdresseRepository(pDA)
                Dim firmaAdr As Global.Common.VB.Data.Entities.FirmenAdresse = firmaAdrRepo.Get(sMsg)
                If Not String.IsNullOrEmpty(sMsg) Then
                    Dim sMsgTitle As String = "Fehler beim Laden der Firmen-Adresse aus der Datenbank" : CdMsgBox.ShowMsg(sMsgTitle, "Fehlermeldung", sMsgTitle & vbNewLine & vbNewLine & sMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Exit Try
                End If
                ' Holidays depend on the company's country code, state and postal code, and are
                ' loaded for the whole year and not just the month.
                Dim Feiertage As List(Of Global.Common.VB.Classes.Feiertag) = Global.Common.VB.Classes.Feiertag.GetFeiertage(firmaAdr.NKZ, firmaAdr.Bundesland, firmaAdr.PLZ, pintJahr)

                ' --- SqlWhere für Lohnwerte zusammensetzen
                Dim DBParameters As New Dictionary(Of String, Object)
                ' Despite its name, strWhere starts with a join clause. It is handed to
                ' GetLohnwerte with the alias "TblLW", which the ON condition below refers to.
                Dim strWhere As String = " inner join " & pDA.GetFullTableName(DataClasses.MitarbStammdatenRepository.DBName, DataClasses.MitarbStammdatenRepository.TableName) & " As TblMitarb "
                strWhere &= " on TblMitarb.RecordNr = TblLW.MitarbeiterRecNr"
                strWhere &= " where Datum >= @DatumVon And Datum < @DatumBis"
                ' The date range is half-open. For 2023/12, DatumVon is 2023-12-01 and DatumBis is
                ' AddMonths(1) = 2024-01-01, so every time on the last day is included.
                DBParameters.Add("DatumVon", DateSerial(pintJahr, pintMonat, 1))
                DBParameters.Add("DatumBis", DateSerial(pintJahr, pintMonat, 1).AddMonths(1))
                ' For three numbers this appends " AND (TblMitarb.Nummer = @MitarbNummer1 OR ... =
                ' @MitarbNummer2 OR ... = @MitarbNummer3)". With one number the bracket opens and
                ' closes in the same pass. The values go in as parameters, not as SQL text.
                For i = 0 To parrSelMitarbNummern.Count - 1
                    If i <= 0 Then strWhere &= " AND ("
                    If i > 0 Then strWhere &= " OR "
                    strWhere &= "TblMitarb.Nummer = @MitarbNummer" & (i + 1).ToString
                    If i >= parrSelMitarbNummern.Count - 1 Then strWhere &= ")"
                    DBParameters.Add("MitarbNummer" & (i + 1).ToString, parrSelMitarbNummern(i))
                Next
                ' ORDER BY must come after the whole filter, so it is appended last.
                strWhere &= " ORDER BY MitarbeiterRecNr, Datum"

                ' --- Lohnwerte lesen
                Dim lstLohnwerte As List(Of DataClasses.Nachka_Lohnwert) = DataClasses.Nachka_Lohnwert.GetLohnwerte(pDA, strWhere, DBParameters, "TblLW")

                ' --- Die Mitarbeiter-RecNrs zusammenstellen, für die es in den gefundenen Lohnwert-Datensätzen Einträge gibt
                Dim mitarbRecNrs As List(Of Integer) = lstLohnwerte.Select(Function(lw) lw.MitarbeiterRecNr).Distinct().ToList()

                ' --- Mitarbeiter-Stammdaten suchen, für die es Lohnwert-Einträge gibt
                Dim mitarbs As List(Of DataClasses.MitarbStammdaten) = lstMitarb.Where(Function(m) mitarbRecNrs.Contains(m.RecordNr)).ToList

                ' --- Liste der Zoll-Daten durchgehen und für den aktuellen Mitarbeiter die Einträge je Tag durchgehen
                Dim lstZollListe As New List(Of DataObjectZollListe)
                ' For example, 2024/2 gives 29, so each employee gets 29 rows whether or not data
                ' exists for a day.
                Dim iTageProMonat As Integer = Date.DaysInMonth(pintJahr, pintMonat)
                For Each MA As DataClasses.MitarbStammdaten In mitarbs
                    Dim RecNrMitarb As Integer = MA.RecordNr
                    For i = 1 To iTageProMonat

                        Dim ZollDatum As Date = DateSerial(pintJahr, pintMonat, i)

                        ' 2) Nach Tagesdaten die Nachkalkulations-Daten durchsuchen
                        Dim ZListe As New DataObjectZollListe With {.Nummer = MA.Nummer, .TagNr = i, .Name1 = MA.Name1, .Dauer = 0, .Pause = 0, .Beginn = #1/1/1900#, .Ende = #1/1/1900#}
                        ' The holiday name becomes the first remark of the day, so it appears even
                        ' on days without wage values.
                        Dim Feiertag As Global.Common.VB.Classes.Feiertag = Feiertage.FirstOrDefault(Function(ft) ft.Datum.Date = ZollDatum.Date)
                        If Not IsNothing(Feiertag) Then
                            If Not ZListe.Bemerkungen.Contains(Feiertag.Bezeichnung) Then ZListe.Bemerkungen.Add(Feiertag.Bezeichnung)
                        End If
                        Dim lstLW_DayMitarb As List(Of DataClasses.Nachka_Lohnwert) = lstLohnwerte.Where(Function(lw) lw.Datum.Date = ZollDatum.Date And lw.MitarbeiterRecNr = RecNrMitarb).ToList
                        ' This holds the record numbers of the wage types whose hours count toward
                        ' Dauer.
                        Dim lstLohnartRecNrs As List(Of Integer) = lstLohnarten.Where(Function(la) Not la.StundenNichtRechnen).Select(Function(la) la.RecordNr).ToList

                        ' 2.1) Für den aktuellen Tag (die aktuelle Datum-Tag-Werte-Gruppe) für jede DatumTag-Gruppe nach den 
                        '      tatsächlichen Wert-Entry mit Zeiten suchen!
                        Dim bFirstLWEntry As Boolean = Not lstLW_DayMitarb.Any(Function(lw) lw.LohnartRecNrListe.Any(Function(la) lstLohnartRecNrs.Contains(la)) And lw.ZeitKommt.ToString("HH:mm") = "00:00" And lw.ZeitGeht.ToString("HH:mm") = "00:00")
                        For Each LW As DataClasses.Nachka_Lohnwert In lstLW_DayMitarb
                            Dim StdDef As Double = 0
                            Dim StdDefZaehlen As Double = 0
                            Dim StdDefPauseAbziehen As Double = 0

                            ' 2.2) Jede Lohnart addieren nach ihren Kriterien
                            For li As Integer = 0 To LW.LohnartRecNrListe.Count - 1
                                Dim LaRecNr As Integer = LW.LohnartRecNrListe(li)
                                Dim LArt As DataClasses.Nachka_Lohnart = lstLohnarten.FirstOrDefault(Function(la) la.RecordNr = LaRecNr)
                                ' Wage types not found in lstLohnarten are skipped completely:
                                ' their hours count neither for Dauer nor for remarks.
                                If Not IsNothing(LArt) Then
                                    StdDef += LW.StundenListe(li)
                                    ' - Stunden zählen, wenn Lohnart nicht StundenNichtRechnen ist, oder wenn LohnartTyp=Pause ist
                                    ' - Wenn LohnartTyp=Pause ist, dann die Stunden zusätzlich als Pause zählen
                                    If Not LArt.StundenNichtRechnen Or LArt.LohnartTyp = DataClasses.LohnartTyp.Pausenzeit Then StdDefZaehlen += LW.StundenListe(li)
                                    If LArt.LohnartTyp = DataClasses.LohnartTyp.Pausenzeit Then StdDefPauseAbziehen += LW.StundenListe(li)
                                End If
                            Next
                            ' Entries made up only of non-counting hours change neither the hours
                            ' nor the time window, though they can still add a remark below.
                            If StdDefZaehlen <> 0 Then

                                ' 3) Nachkalkulation-Daten addieren
                                ZListe.Dauer += StdDefZaehlen
                                ZListe.Pause += StdDefPauseAbziehen
                                ' - Zeitfenster ermitteln
                                If bFirstLWEntry And LW.LohnartRecNrListe.Any(Function(lid) lstLohnartRecNrs.Contains(lid)) Then
                                    If LW.ZeitKommt <> #1/1/1900# And (ZListe.Beginn = #1/1/1900# Or LW.ZeitKommt < ZListe.Beginn) Then ZListe.Beginn = LW.ZeitKommt
                                    If LW.ZeitGeht <> #1/1/1900# And (ZListe.Ende = #1/1/1900# Or LW.ZeitGeht > ZListe.Ende) Then ZListe.Ende = LW.ZeitGeht
                                End If
                            End If

                            ' 5) Bemerkung eintragen, wenn Tätigkeit oder Tätigkeit2 ausgefüllt ist
                            If StdDef <> 0 Then
                                Dim Bem As String = LW.Taetigkeit.Trim
                                If String.IsNullOrEmpty(Bem) Then Bem = LW.Taetigkeit2.Trim
                                If Not String.IsNullOrEmpty(Bem) Then
                                    If Not ZListe.Bemerkungen.Contains(Bem) Then ZListe.Bemerkungen.Add(Bem)
                                End If
                            End If

                        Next

                        ' The row is added even when nothing was found, which keeps one row per
                        ' day per employee.
                        lstZollListe.Add(ZListe)

                    Next
                Next


                ' D) Projekte aus der DB-Tabelle "Plan.Projektdaten" abfragen und aufbereiten
                If pDA.DBType = Global.Common.VB.Classes.DataAccess.EnumDBType.SQL AndAlso pDA.GetTableExists("Plan", "Projektdaten") AndAlso pDA.GetTableExists("Plan_BZP", "ProjekteStandard") Then

                    ' D.1) Std-Projekt-Nummern ermitteln
                    Dim lstPrjStd As List(Of DataClasses.Plan_BZP_ProjekteStandard) = DataClasses.Plan_BZP_ProjekteStandard.GetStandardProjekte(pDA)

                    ' D.2) Where-String und SqlParamter zusammenstellen
                    DBParameters.Clear()
                    Dim fullTblNamePrjDaten As String = pDA.GetFullTableName("Plan", "Projektdaten")
                    Dim fullTblNamePrjStd As String = pDA.GetFullTableName("Plan_BZP", "ProjekteStandard")
                    ' This join text is passed to GetProjektdaten with the alias "TblPrjDaten",
                    ' which the ON condition refers to. The date range is the same half-open month
                    ' range as above.
                    strWhere = " INNER JOIN " & fullTblNamePrjStd & " As TblPrjStd"
                    strWhere &= " ON TblPrjDaten.StdPrjIndex = TblPrjStd.StdPrjIndex"
                    strWhere &= " WHERE (Datum >= @ZeitraumStart AND Datum < @ZeitraumEnde) AND (PrjNr = @StdPrjNr)"
                    DBParameters.Add("ZeitraumStart", DateSerial(pintJahr, pintMonat, 1))
                    DBParameters.Add("ZeitraumEnde", DateSerial(pintJahr, pintMonat, 1).AddMonths(1))
                    DBParameters.Add("StdPrjNr", "99999999")
                    For i = 0 To parrSelMitarbNummern.Count - 1
                        If i <= 0 Then strWhere &= " AND ("
                        If i > 0 Then strWhere &= " OR "
                        ' Nummer is unqualified here, unlike TblMitarb.Nummer in the wage-value
                        ' filter.
                        strWhere &= "Nummer = @MitarbNummer" & (i + 1).ToString
                        If i >= parrSelMitarbNummern.Count - 1 Then strWhere &= ")"
                        DBParameters.Add("MitarbNummer" & (i + 1).ToString, parrSelMitarbNummern(i))
                    Next

                    ' D.3) Projekt-Daten einlesen
                    Dim lstProjekte As List(Of DataClasses.Plan_Projektdaten) = DataClasses.Plan_Projektdaten.GetProjektdaten(pDA, strWhere, DBParameters, "TblPrjDaten")

                    ' D.4) Nummern der Mitarbeiter finden, die im Planung-Projektdaten Einträge haben
                    Dim lstPrjDaten As List(Of String) = lstProjekte.Select(Function(pd) pd.Nummer).Distinct().ToList()

                    ' D.5) Liste der Mitarbeiter-Stammdaten um jene reduzieren, für die es auch Einträge in der Planung-Projektdaten gibt
                    mitarbs = lstMitarb.Where(Function(m) lstPrjDaten.Contains(m.Nummer)).ToList

                    ' D.6) Die Liste der Projekt-Daten durchgehen und für den aktuellen Mitarbeiter die Einträge je Tag durchgehen
                    For Each MA As DataClasses.MitarbStammdaten In mitarbs
                        Dim NummerMitarb As String = MA.Nummer
                        For i = 1 To iTageProMonat

                            Dim ZollDatum As Date = DateSerial(pintJahr, pintMonat, i)

                            ' 6.1) Den aktuellen Mitarbeiter aus der ZollListe suchen und ggf. hinzufügen
                            Dim ZListe As DataObjectZollListe = lstZollListe.FirstOrDefault(Function(zl) zl.TagNr = i And zl.Nummer = NummerMitarb)
                            If IsNothing(ZListe) Then
                                ZListe = New DataObjectZollListe With {.Nummer = MA.Nummer, .TagNr = i, .Name1 = MA.Name1, .Dauer = 0, .Pause = 0, .Beginn = #1/1/1900#, .Ende = #1/1/1900#}
                                Dim Feiertag As Global.Common.VB.Classes.Feiertag = Feiertage.FirstOrDefault(Function(ft) ft.Datum.Date = ZollDatum.Date)
                                If Not IsNothing(Feiertag) Then
                                    If Not ZListe.Bemerkungen.Contains(Feiertag.Bezeichnung) Then ZListe.Bemerkungen.Add(Feiertag.Bezeichnung)
                                End If

                                lstZollListe.Add(ZListe)

                            End If

                        Next
                    Next

                    ' D.7) Jetzt erst die einzelnen Projekt-Daten zusammenrechnen und dann zur Zollliste hinzufügen
                    For Each PD As DataClasses.Plan_Projektdaten In lstProjekte
                        ' The query is limited to one month, so the day of month alone identifies
                        ' the row together with the employee number.
                        Dim iTag As Integer = DatePart(DateInterval.Day, PD.Datum)
                        Dim sMitarbNummer As String = PD.Nummer
                        Dim lStdPrjIndex As Int64 = PD.StdPrjIndex
                        ' Project rows without a matching standard project, or without a list row,
                        ' add nothing.
                        Dim STDPrjBez As DataClasses.Plan_BZP_ProjekteStandard = lstPrjStd.FirstOrDefault(Function(sp) sp.StdPrjIndex = lStdPrjIndex)
                        Dim ZListe As DataObjectZollListe = lstZollListe.FirstOrDefault(Function(zl) zl.TagNr = iTag And zl.Nummer = sMitarbNummer)
                        If Not IsNothing(STDPrjBez) And Not IsNothing(ZListe) Then
                            ' Only the standard project's description is added as a distinct
                            ' remark. Project data does not change hours or times.
                            If Not ZListe.Bemerkungen.Contains(STDPrjBez.Bezeichnung) Then ZListe.Bemerkungen.Add(STDPrjBez.Bezeichnung)
                        End If
                    Next
                End If

                ' result is assigned only here, so every early exit and every exception leaves the
                ' empty list.
                result = lstZollListe

            Catch ex As Exception
                ' After the error is shown, control falls through to the return with the empty
                ' result.
                CdMsgBox.ShowErr(ex)
                Exit Try
            End Try

            Return result

        End Function

    End Class

End Namespace
