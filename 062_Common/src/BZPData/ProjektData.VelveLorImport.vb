' Imports a project from VelveLor into the construction-schedule tables: one project row, then one
' phase row per position and one daily row per person per working day. ImportDataProjektVelveLor
' uses a single SqlConnection to look for a project with the same PrjNr and Reparatur flag. If one
' exists and the user agrees to overwrite, it deletes the project, phase and daily rows before
' inserting them again. Scaffolding positions are scheduled first, then all other positions, and
' each phase starts on the next weekday after the previous phase ends. Errors come back through
' the ByRef text, with markers showing how far the select and insert stages got.
Imports System.Data.SqlClient
Imports System.Windows
Imports BZPData.BasicFunctions
Imports BZPData.DateTimeFunctions
Imports DataObjects
Imports Common.DataObjects
Imports Common.VB.Data
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls
Imports Geocoding

Namespace BZPData
Partial Public Class ProjektData

#Region "Velvelor"

    ''' <summary>
    ''' Returns True when the import completes and False when the user declines to overwrite or any
    ''' exception occurs. With pbolProjektOnly set, only the project row is written. pintPAIndex is
    ''' copied into every phase row, and AppSettings.PrjChanged is reset only on the success path.
    ''' </summary>
    Public Shared Function ImportDataProjektVelveLor(pProjektVelvelor As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor, pdatBeginn As Date?, pdatEndeFix As Date?, pstrBauleiterPersNr As String, pProjektPositionenVelveLor As List(Of DataObjects.ProjektPositionVelveLor), pintPAIndex As Integer, ByRef pstrErrorText As String, pstrNachtragSchlüssel As List(Of String), pbolProjektOnly As Boolean) As Boolean

        Dim strSQL As String = ""
        Dim bolSelectOk As Boolean = False
        Dim bolInsertOk As Boolean = False
        Dim cnDB As SqlConnection = Nothing

        Try

            Dim dsData As New DataSet
            Dim strNachtragSchlüssel As String = String.Empty
            ' Joins the supplement keys with ";" and trims the trailing separator, so {"A","B"}
            ' becomes "A;B" and an empty list gives an empty string.
            For Each str As String In pstrNachtragSchlüssel
                strNachtragSchlüssel = strNachtragSchlüssel & str & ";"
            Next
            If strNachtragSchlüssel.EndsWith(";") Then strNachtragSchlüssel = strNachtragSchlüssel.Substring(0, strNachtragSchlüssel.Length - 1)
            Dim dblArbeitsstd As Double = 0
            ' Sums working hours over all positions, scaffolding and other alike, and hands the
            ' total to InsertProjektVelveLor for the project row.
            For Each objPos As DataObjects.ProjektPositionVelveLor In pProjektPositionenVelveLor
                dblArbeitsstd += objPos.ArbeitsStd
            Next

            cnDB = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            ' Rows are matched on PrjNr plus the Reparatur flag, written as the literal 'True' or
            ' 'False'. The same pair is used by the deletes and all later inserts, and a null
            ' PrjNr is stored as an empty string.
            Dim cmdDB As New SqlCommand("SELECT * FROM Plan_BZP_Projekte " &
                                        "WHERE PrjNr = @PrjNr" &
                                        " AND Reparatur = '" & If(pProjektVelvelor.Reparatur, "True", "False") & "'", cnDB)
            cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))

            Dim daDB As New SqlDataAdapter

            cnDB.Open()

            daDB.SelectCommand = cmdDB
            ' Table 0 of the DataSet holds the matching rows. bolSelectOk is set only after the
            ' lookup succeeds, so the error text can tell a failed select from later failures.
            daDB.Fill(dsData)
            bolSelectOk = True

            ' Overwriting means deleting the project, phase and daily rows for this
            ' PrjNr/Reparatur pair and then inserting them again from VelveLor.
            If dsData.Tables(0).Rows.Count > 0 Then
                ' Declining closes the connection and returns False without touching any table.
                ' pstrErrorText is left unchanged in that case.
                If MessageBox.Show(If(pProjektVelvelor.Reparatur, "Reparaturauftrag: ", "Projekt: ") & pProjektVelvelor.PrjNr & " wurde bereits angelegt. Sollen die Daten aus dem Bauzeitenplaner mit den Daten aus VelveLor überschrieben werden?", "Datenimport VelveLor...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                    cnDB.Close()
                    cnDB = Nothing
                    Return False
                Else
                    'Projekt wird aktualisiert (löschen und neu anlegen)
                    cmdDB = New SqlCommand("DELETE FROM Plan_BZP_Projekte " &
                            "WHERE PrjNr = @PrjNr" &
                            " AND Reparatur = '" & If(pProjektVelvelor.Reparatur, "True", "False") & "'", cnDB)
                    cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                    ' Existing project, phase and daily rows are removed in that order before
                    ' anything is inserted. An overwrite therefore replaces the whole schedule
                    ' instead of merging into it.
                    cmdDB.ExecuteNonQuery()
                    cmdDB = New SqlCommand("DELETE FROM Plan_BZP_Bauphasen " &
                            "WHERE PrjNr = @PrjNr" &
                            " AND Reparatur = '" & If(pProjektVelvelor.Reparatur, "True", "False") & "'", cnDB)
                    cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                    cmdDB.ExecuteNonQuery()
                    cmdDB = New SqlCommand("DELETE FROM Plan_Projektdaten " &
                            "WHERE PrjNr = @PrjNr" &
                            " AND Reparatur = '" & If(pProjektVelvelor.Reparatur, "True", "False") & "'", cnDB)
                    cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                    cmdDB.ExecuteNonQuery()
                End If
            End If

            'Projekt anlegen
            PlanBZPData.InsertProjektVelveLor(pProjektVelvelor, 0, pstrBauleiterPersNr, strNachtragSchlüssel, dblArbeitsstd, pdatEndeFix, False)

            'Bauphasen anlegen und Bauzeiten-Daten anlegen
            Dim dtmBauphasenBeginn As Date
            ' First phase start. When no begin date is passed, the fixed fallback 1 Jan 2000 is
            ' used.
            If pdatBeginn.HasValue Then
                dtmBauphasenBeginn = pdatBeginn.Value
            Else
                dtmBauphasenBeginn = #1/1/2000#
            End If
            Dim intBauphasenDauer As Integer = 0

            ' Predecessor phase number written into each phase row. It is 0 for the first phase
            ' and carries over from the scaffolding pass into the second pass.
            Dim intVorgängerBauphase As Integer = 0

            ' The project-only case writes nothing beyond the project row inserted above.
            If pbolProjektOnly = True Then

            Else

                'Bauphasen und Projektdaten-Einträge Gerüstbau
                For Each objPos In pProjektPositionenVelveLor

                    ' The list is walked twice, scaffolding positions here and all others below,
                    ' so scaffolding phases always get the earliest dates in the chain.
                    If objPos.IstGerüst Then

                        'Vorbereiten für SQL-Statement: Sonderzeichen wie %, / usw. aus BezeichnungArtikel entfernen
                        objPos.BauphaseBez = RemoveSonderzeichen(objPos.BauphaseBez)
                        ' A fresh GUID links this phase row to its daily rows through the BZPGUID
                        ' column.
                        Dim strBZPGuid As String = Guid.NewGuid.ToString
                        bolInsertOk = False

                        Dim strMitarbeiterNachkalk As String = ""
                        ' Repeats "9999" once per person with ";" between them: 3 persons give
                        ' "9999;9999;9999", and 0 persons give an empty string.
                        For intMitarbeiter As Integer = 1 To objPos.Personen
                            strMitarbeiterNachkalk = strMitarbeiterNachkalk & "9999" & If(intMitarbeiter < objPos.Personen, ";", "")
                        Next

                        'Bauphasendatum (Ende) = Bauphasenbeginn + Bauphasendauer -1, dabei Wochenende aussparen
                        Dim datBauphasenEnde As Date? = DateBauphaseEnde(dtmBauphasenBeginn, CInt(objPos.Arbeitstage), False)

                        ' Aufwand is Dauer times Personen, so 5 days with 2 persons gives 10.
                        ' Beginn is written as dd.MM.yyyy. Scaffolding rows set Gerüst TRUE and
                        ' leave out ArbeitsStd.
                        strSQL = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, VorgängerBauphase, Verzug, MitarbeiterNachkalk, Bemerkung, Reparatur, BZPGUID, PA_Index, SamstagArbeit, KO_Index, Gerüst) " &
                "VALUES (@PrjNr, " & objPos.Bauphase.ToString & ", @Bezeichnung, " &
                objPos.Dauer.ToString & ", " & objPos.Personen.ToString & ", " & (objPos.Dauer * objPos.Personen).ToString & ", '" & dtmBauphasenBeginn.ToString("dd.MM.yyyy") & "', " & intVorgängerBauphase.ToString & ", 0, '" & strMitarbeiterNachkalk & "', '', '" & If(pProjektVelvelor.Reparatur, "TRUE", "FALSE") & "', '" & strBZPGuid & " ', " & pintPAIndex.ToString & ", '" &
                If(AppSettings.EinstellungenFirma.SamstagArbeit, "TRUE", "FALSE") & "', 0, 'TRUE')"
                        cmdDB = New SqlCommand(strSQL, cnDB)
                        cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                        cmdDB.Parameters.AddWithValue("@Bezeichnung", If(objPos.BauphaseBez, String.Empty))
                        ' bolInsertOk is cleared before and set after each phase insert, so it
                        ' reflects only the most recent phase row.
                        Dim intCount As Integer = cmdDB.ExecuteNonQuery
                        bolInsertOk = True

                        'Projektdaten-Eintrag mit Bauphasenenden anlegen
                        Dim intAnzahlTage As Integer = CInt(objPos.Dauer)
                        ' One run of daily rows per person, from phase start to the bound returned
                        ' by DateBauphaseEndCheckWeekEnd. For example, 2 persons over 5 working
                        ' days give 10 rows. Typ receives intFM_Index, which stays 0.
                        For p As Integer = 1 To objPos.Personen
                            Dim datTAge As Date = dtmBauphasenBeginn
                            Dim datBauphasenObereGrenze As Date = DateBauphaseEndCheckWeekEnd(dtmBauphasenBeginn, intAnzahlTage, False)
                            Dim intFM_Index As Integer = 0
                            Do Until datTAge > datBauphasenObereGrenze
                                ' With Sunday as the first day, Weekday returns vbSunday (1) or
                                ' vbSaturday (7) for weekend days. Those days and any day
                                ' IsFeiertag reports are skipped without writing a row.
                                If Weekday(datTAge, FirstDayOfWeek.Sunday) <> vbSaturday AndAlso Weekday(datTAge, FirstDayOfWeek.Sunday) <> vbSunday AndAlso Not PlanBZPData.IsFeiertag(datTAge, "") Then
                                    strSQL = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, Bezeichnung, StdPrjIndex) VALUES ('" & Guid.NewGuid.ToString & "', @PrjNr, '" & datTAge.ToString("dd.MM.yyyy") & "', 0, '9999', 3, 'false', 'false', 'true', 'true', " & intFM_Index.ToString & ", '" & strBZPGuid & "', '" & If(pProjektVelvelor.Reparatur, "True", "False") & "', @Bezeichnung, 0)"
                                    cmdDB = New SqlCommand(strSQL, cnDB)
                                    cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                                    cmdDB.Parameters.AddWithValue("@Bezeichnung", If(objPos.BauphaseBez, String.Empty))
                                    cmdDB.ExecuteNonQuery()
                                End If
                                ' The loop steps one calendar day at a time, so weekends and
                                ' holidays are visited but only advance the date.
                                datTAge = DateAdd(DateInterval.Day, 1, datTAge)
                            Loop
                        Next

                        ' This phase becomes the predecessor of the next phase written, including
                        ' the first phase of the second pass.
                        intVorgängerBauphase = objPos.Bauphase

                        'Bauphasenbeginn für neue Bauphase berechnen
                        'Bauphasenbeginn für nächste Bauphase = nächster Arbeitstag nach Bauphasenende, Wochenende aussparen
                        dtmBauphasenBeginn = DateBauphaseEnde(dtmBauphasenBeginn, intAnzahlTage, False)   'Bauphasenende
                        ' The next phase starts the day after this phase ends. A Saturday is moved
                        ' +2 and a Sunday +1, so an end on Friday gives a Monday start. Holidays
                        ' are not skipped here; a start on a holiday only loses that day's daily
                        ' row.
                        dtmBauphasenBeginn = DateAdd(DateInterval.Day, 1, dtmBauphasenBeginn)             'Nächster Tag
                        If Weekday(dtmBauphasenBeginn, FirstDayOfWeek.Sunday) = vbSaturday Then               'Wenn Samstag, dann +2 und Sonntag raus
                            dtmBauphasenBeginn = DateAdd(DateInterval.Day, 2, dtmBauphasenBeginn)
                        ElseIf Weekday(dtmBauphasenBeginn, FirstDayOfWeek.Sunday) = vbSunday Then           'Wenn Sonntag, dann +1
                            dtmBauphasenBeginn = DateAdd(DateInterval.Day, 1, dtmBauphasenBeginn)
                        End If

                    End If

                Next

                'Bauphasen und Projektdaten-Einträge Sonstige
                For Each objPos In pProjektPositionenVelveLor

                    ' Non-scaffolding positions continue the date chain from where the last
                    ' scaffolding phase ended, or from the initial start if there was none.
                    If Not objPos.IstGerüst Then

                        'Vorbereiten für SQL-Statement: Sonderzeichen wie %, / usw. aus BezeichnungArtikel entfernen
                        objPos.BauphaseBez = RemoveSonderzeichen(objPos.BauphaseBez)
                        Dim strBZPGuid As String = Guid.NewGuid.ToString
                        bolInsertOk = False

                        Dim strMitarbeiterNachkalk As String = ""
                        For intMitarbeiter As Integer = 1 To objPos.Personen
                            strMitarbeiterNachkalk = strMitarbeiterNachkalk & "9999" & If(intMitarbeiter < objPos.Personen, ";", "")
                        Next
                        ' Same layout as the scaffolding insert, plus ArbeitsStd with Gerüst
                        ' FALSE. Hours are formatted with two decimals and any comma is replaced
                        ' by a dot, so 12.5 becomes "12.50" under both German and English culture.
                        strSQL = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, VorgängerBauphase, Verzug, MitarbeiterNachkalk, Bemerkung, Reparatur, BZPGUID, PA_Index, SamstagArbeit, KO_Index, Gerüst, ArbeitsStd) " &
                    "VALUES (@PrjNr, " & objPos.Bauphase.ToString & ", @Bezeichnung, " &
                    objPos.Dauer.ToString & ", " & objPos.Personen.ToString & ", " & (objPos.Dauer * objPos.Personen).ToString & ", '" & dtmBauphasenBeginn.ToString("dd.MM.yyyy") & "', " & intVorgängerBauphase.ToString & ", 0, '" & strMitarbeiterNachkalk & "', '', '" & If(pProjektVelvelor.Reparatur, "TRUE", "FALSE") & "', '" & strBZPGuid & " ', " & pintPAIndex.ToString & ", '" &
                    If(AppSettings.EinstellungenFirma.SamstagArbeit, "TRUE", "FALSE") & "', 0, 'FALSE', " & Replace(objPos.ArbeitsStd.ToString("0.00"), ",", ".") & ")"
                        cmdDB = New SqlCommand(strSQL, cnDB)
                        cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                        cmdDB.Parameters.AddWithValue("@Bezeichnung", If(objPos.BauphaseBez, String.Empty))
                        Dim intCount As Integer = cmdDB.ExecuteNonQuery
                        bolInsertOk = True

                        'Projektdaten-Eintrag mit Bauphasenenden anlegen
                        Dim intAnzahlTage As Integer = CInt(objPos.Dauer)
                        ' Daily rows are built exactly as in the scaffolding pass: one sequence
                        ' per person, skipping weekends and holidays, all linked by strBZPGuid.
                        For p As Integer = 1 To objPos.Personen
                            Dim datTAge As Date = dtmBauphasenBeginn
                            Dim datBauphasenObereGrenze As Date = DateBauphaseEndCheckWeekEnd(dtmBauphasenBeginn, intAnzahlTage, False)
                            Dim intFM_Index As Integer = 0
                            Do Until datTAge > datBauphasenObereGrenze
                                If Weekday(datTAge, FirstDayOfWeek.Sunday) <> vbSaturday AndAlso Weekday(datTAge, FirstDayOfWeek.Sunday) <> vbSunday AndAlso Not PlanBZPData.IsFeiertag(datTAge, "") Then
                                    strSQL = "INSERT INTO Plan_ProjektDaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, Bezeichnung, StdPrjIndex) VALUES ('" & Guid.NewGuid.ToString & "', @PrjNr, '" & datTAge.ToString("dd.MM.yyyy") & "', 0, '9999', 3, 'false', 'false', 'true', 'true', " & intFM_Index.ToString & ", '" & strBZPGuid & "', '" & If(pProjektVelvelor.Reparatur, "True", "False") & "', @Bezeichnung, 0)"
                                    cmdDB = New SqlCommand(strSQL, cnDB)
                                    cmdDB.Parameters.AddWithValue("@PrjNr", If(pProjektVelvelor.PrjNr, String.Empty))
                                    cmdDB.Parameters.AddWithValue("@Bezeichnung", If(objPos.BauphaseBez, String.Empty))
                                    cmdDB.ExecuteNonQuery()
                                End If
                                datTAge = DateAdd(DateInterval.Day, 1, datTAge)
                            Loop
                        Next

                        intVorgängerBauphase = objPos.Bauphase

                        'Bauphasenbeginn für neue Bauphase berechnen
                        'Bauphasenbeginn für nächste Bauphase = nächster Arbeitstag nach Bauphasenende, Wochenende aussparen
                        dtmBauphasenBeginn = DateBauphaseEnde(dtmBauphasenBeginn, intAnzahlTage, False)   'Bauphasenende
                        ' The weekend push works as above and keeps the chain on weekdays for the
                        ' next non-scaffolding phase.
                        dtmBauphasenBeginn = DateAdd(DateInterval.Day, 1, dtmBauphasenBeginn)             'Nächster Tag
                        If Weekday(dtmBauphasenBeginn, FirstDayOfWeek.Sunday) = vbSaturday Then               'Wenn Samstag, dann +2 und Sonntag raus
                            dtmBauphasenBeginn = DateAdd(DateInterval.Day, 2, dtmBauphasenBeginn)
                        ElseIf Weekday(dtmBauphasenBeginn, FirstDayOfWeek.Sunday) = vbSunday Then           'Wenn Sonntag, dann +1
                            dtmBauphasenBeginn = DateAdd(DateInterval.Day, 1, dtmBauphasenBeginn)
                        End If

                        ' Counts the non-scaffolding phases written in this pass.
                        intBauphasenDauer += 1
                    End If
                Next

            End If

            ' The success path closes the connection and clears the project-changed flag before
            ' returning True.
            cnDB.Close()
            cnDB = Nothing

            AppSettings.PrjChanged = False
            Return True

        Catch ex As Exception

            ' The error text is the exception message plus select and insert markers. If
            ' InsertProjektVelveLor fails, the insert marker reads "error" because no phase was
            ' attempted yet. If a daily-row insert fails after its phase row succeeded, it reads
            ' "ok".
            pstrErrorText = ex.Message & vbNewLine
            Dim strTextSelect As String = If(bolSelectOk, "ok", "error")
            pstrErrorText = pstrErrorText & "Select: " & strTextSelect & vbNewLine
            Dim strTextInsert As String = If(bolInsertOk, "ok", "error")
            pstrErrorText = pstrErrorText & "Insert " & strTextInsert & vbNewLine
            ' cnDB is Nothing here only if building the connection failed, so the close runs
            ' whenever a connection object exists.
            If cnDB IsNot Nothing Then cnDB.Close()

            Return False
        End Try

    End Function

#End Region


End Class
End Namespace
