' Copies a vehicle or machine booking into a project over a date range and loads planning,
' work-order, site-diary, document and absence data for the planning views. The copy step talks to
' SQL Server directly over its own connection. The loaders go through AppSettings.DataAccess,
' repositories or AppSettings.DokuMan. The day-planning method reads the cached AppSettings lists
' of work orders and appointments, so those lists must be filled before it is called. Load errors
' surface as exceptions, except for the absence loader, which reports them through a ByRef text
' and returns Nothing.
Imports CommonPlanBZP.Classes
Imports System.Data.SqlClient
Imports DataObjects
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Dokumentenmanagement.API
Imports PlanData.ViewModels
Imports PlanData.Settings

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' Writes one planning row per working day between pdatCopyVon and pdatCopyBis, both inclusive.
    ''' For example, Friday to Monday yields Friday and Monday, and Monday is skipped if IsFeiertag
    ''' reports a holiday. Any existing row for the same FM_Index and date is deleted first, so
    ''' running the copy again replaces rows instead of duplicating them.
    ''' </summary>
    Public Shared Sub CopyFahrzeugMaschine(pPrj As DataObjects.DataObjectProjekt, pdatCopyVon As Date, pdatCopyBis As Date, plngFMIndex As Long, plngStdPrjIndex As Long)
        Dim sql As String = String.Empty
        Dim lngTypeFM As Integer = 0
        Dim cn As SqlClient.SqlConnection = Nothing

        Try

            ' lngTypeFM is 1 for the vehicle index range, 2 for the machine range, and stays 0 if
            ' the index lies in neither; that value is written as Typ.
            If plngFMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) And plngFMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then
                lngTypeFM = 1
            ElseIf plngFMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) And plngFMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then
                lngTypeFM = 2
            End If

            ' The connection stays open for the whole loop. Each delete and insert runs as its own
            ' command without a transaction, so days handled before an exception keep their new
            ' rows.
            cn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            cn.Open()

            Dim datDatum As Date = pdatCopyVon
            Do While datDatum <= pdatCopyBis
                ' With Sunday as the first day, Weekday returns 1 for Sunday and 7 for Saturday,
                ' which match the numeric values of FirstDayOfWeek.Sunday and
                ' FirstDayOfWeek.Saturday, so both weekend days are skipped.
                If Weekday(datDatum, FirstDayOfWeek.Sunday) <> FirstDayOfWeek.Saturday AndAlso Weekday(datDatum, FirstDayOfWeek.Sunday) <> FirstDayOfWeek.Sunday Then
                    Dim f As String = ""
                    If PlanBZPData.IsFeiertag(datDatum, f) = False Then
                        sql = "DELETE FROM Plan_Projektdaten WHERE FM_Index = " & plngFMIndex.ToString & " AND Datum = '" & datDatum.ToString("dd.MM.yyyy") & "'"
                        Dim cmdX As New SqlClient.SqlCommand(sql, cn)
                        cmdX.ExecuteNonQuery()
                        ' The row gets Dauer 3, BL and TL false, VM and NM true, an empty Nummer
                        ' and BZPGUID, and a fresh GUID. A plngStdPrjIndex of 0 is stored as NULL.
                        sql = "INSERT INTO Plan_Projektdaten " &
                                "(PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, GUID, StdPrjIndex) " &
                            "VALUES(" &
                                "@PrjNr, '" & datDatum.ToString("dd.MM.yyyy") & "', " &
                                plngFMIndex.ToString & ", '', 3, 'false', 'false', 'true', 'true', " &
                                       lngTypeFM.ToString & ", '', '" & If(pPrj.Reparatur, "true", "false") & "', '" & System.Guid.NewGuid.ToString & "', " & If(plngStdPrjIndex = 0, "NULL", plngStdPrjIndex.ToString) & ")"
                        Dim cmd As New SqlClient.SqlCommand(sql, cn)
                        ' Only the project number is passed as a parameter, and a Nothing PrjNr
                        ' becomes an empty string.
                        cmd.Parameters.AddWithValue("@PrjNr", If(pPrj.PrjNr, ""))
                        cmd.ExecuteNonQuery()
                    End If
                End If

                datDatum = DateAdd(DateInterval.Day, 1, datDatum)
            Loop
            cn.Close()
            cn = Nothing

        Catch ex As Exception
            ' On failure the connection is disposed and the error is shown in a message box rather
            ' than rethrown, so the caller cannot tell the copy failed.
            If cn IsNot Nothing Then cn.Dispose()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Laden der Arbeitsauftrag-Rubriken aus DB
    ''' </summary>
    Public Shared Function GetDataArbAufRubriken() As List(Of ArbAufRubrik)
        Dim probj As New ArbAufRubrikRepository(AppSettings.DataAccess)
        Dim perrText As String = ""
        ' The repository reports problems through perrText instead of throwing, so any non-empty
        ' text is turned into an exception with the original text as inner exception.
        Dim plisResults = probj.GetList(perrText)

        If Not String.IsNullOrEmpty(perrText) Then
            Throw New Exception("Fehler beim Laden der Rubriken", New Exception(perrText))
        End If

        For Each probjRubrik In plisResults
            ' Rubrics without a stored colour get a fixed default colour string, so callers can
            ' rely on Farbe being non-empty.
            If String.IsNullOrEmpty(probjRubrik.Farbe) Then probjRubrik.Farbe = "#FF0000"
        Next

        Return plisResults
    End Function

    ''' <summary>
    ''' Laden der Arbeitsauftrag-Termine aus DB
    ''' </summary>
    Public Shared Function GetDataArbAufTermine() As List(Of ArbAufTermin)
        Dim probj As New ArbAufTerminRepository(AppSettings.DataAccess)
        Dim perrText As String = ""
        Dim plisResults = probj.GetList(perrText)

        If Not String.IsNullOrEmpty(perrText) Then
            Throw New Exception("Fehler beim Laden der Termine", New Exception(perrText))
        End If

        Return plisResults
    End Function

    ''' <summary>
    ''' Laden der Arbeitsaufträge aus DB
    ''' </summary>
    Public Shared Function GetDataArbeitsauftraege() As List(Of Arbeitsauftrag)
        Dim probj As New ArbeitsauftragRepository(AppSettings.DataAccess)
        Dim perrText As String = ""
        Dim plisResults = probj.GetList(perrText)

        If Not String.IsNullOrEmpty(perrText) Then
            Throw New Exception("Fehler beim Laden der Arbeitsaufträge", New Exception(perrText))
        End If

        Return plisResults
    End Function


    ''' <summary>
    ''' Combines the projects planned on a day, or in its week when pbolWochenplanung is set, with
    ''' the cached work orders that have an appointment in that period. Matching orders come first
    ''' in the result. After them comes one placeholder order for each planned project that has no
    ''' matching planned order left, marked by its Schlagworte text.
    ''' </summary>
    Public Shared Function GetDataArbeitsauftraegeTagesplanung(pdatTagesDatum As Date, Optional pbolWochenplanung As Boolean = False) As List(Of ArbeitsauftragViewModel)

        ' Projekte ermitteln, deren Projektdaten an diesem Tag geplant sind
        Dim plisDoProjekte As List(Of DataObjectProjekt) = GetDataProjekteTagesplanung(pdatTagesDatum, True, pbolWochenplanung)

        ' Projektbasierte Arbeitsaufträge ausfiltern
        Dim plisDoProjekteArbeitsauftraege As List(Of DataObjectProjekt) = plisDoProjekte.Where(Function(p) Not p.Arbeitsauftrag).ToList

        ' Alle Termine durchsuchen, ob dort der Tag vorkommt
        Dim plisArbAufTermine As List(Of ArbAufTermin)
        ' The week runs from the first day returned by GetDatumErsterTagWoche through six days
        ' later, seven days in all, and both ends compare by date only.
        If pbolWochenplanung Then
            Dim datErsterTag As Date = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(pdatTagesDatum)
            plisArbAufTermine = AppSettings.ArbeitsauftraegeTermine.Where(Function(t) t.Datum.Date >= datErsterTag.Date AndAlso t.Datum.Date <= datErsterTag.Date.AddDays(6)).ToList
        Else
            plisArbAufTermine = AppSettings.ArbeitsauftraegeTermine.Where(Function(t) t.Datum.Date.Equals(pdatTagesDatum.Date)).ToList
        End If

        ' Liste von Schlüsseln zur weiteren Verarbeitung erstellen
        Dim plisArbAufTermineGuids As List(Of String) = plisArbAufTermine.Select(Function(t) t.ArbeitsauftragGUID).Distinct().ToList

        ' Arbeitsaufträge vom gewünschten Tag ermitteln über die Terminliste
        Dim plisArbeitsauftraegeAufTermine As List(Of ArbeitsauftragViewModel) = AppSettings.Arbeitsauftraege.
            Where(Function(a) plisArbAufTermineGuids.Contains(a.ArbeitsauftragGUID)).ToList

        ' Nur geplante Arbeitsaufträge
        Dim plisArbeitsauftraege As List(Of ArbeitsauftragViewModel) = plisArbeitsauftraegeAufTermine.
            Where(Function(a) String.Equals(a?.Dokument?.BearbStatus, "geplant")).ToList

        ' Liste von Schlüsseln zur weiteren Verarbeitung erstellen
        Dim plisProjektKeys As List(Of String) = plisDoProjekteArbeitsauftraege.Select(Function(p) If(p.Reparatur, "R", "P") & p.PrjNr).ToList

        ' Nur Arbeitsaufträge zu den ermittelten Projekten
        plisArbeitsauftraege = plisArbeitsauftraege.Where(Function(a) plisProjektKeys.Contains(a.AuftragKey)).ToList

        Dim plisArbAuftrKeys As List(Of String) = plisArbeitsauftraege.Select(Function(a) a.AuftragKey).Distinct().ToList

        ' This compares against the unfiltered project list. Projects whose Arbeitsauftrag flag is
        ' set contribute no key to the filter above, so they get a placeholder unless another
        ' listed project with the same key matched.
        Dim plisProjekteNichtMehrGeplant As List(Of DataObjectProjekt) = plisDoProjekte.Where(Function(p) Not plisArbAuftrKeys.Contains(If(p.Reparatur, "R", "P") & p.PrjNr)).ToList

        Dim plisArbeitsauftraegeProjekteNichtMehr As New List(Of ArbeitsauftragViewModel)
        For Each projekt In plisProjekteNichtMehrGeplant

            Dim auftrag As New Arbeitsauftrag With {
                .AdresseKey = projekt.KundenNr,
                .AuftragKey = If(projekt.Reparatur, "R", "P") & projekt.PrjNr
            }

            Dim dok As New Dokument With {
                .AdresseKey = projekt.KundenNr,
                .AuftragKey = If(projekt.Reparatur, "R", "P") & projekt.PrjNr,
                .Schlagworte = "Arbeitsauftrag verschoben/gelöscht"
            }

            Dim model As New ArbeitsauftragViewModel(auftrag) With {
                .Dokument = dok
            }

            plisArbeitsauftraegeProjekteNichtMehr.Add(model)

        Next


        Dim plisResult As New List(Of ArbeitsauftragViewModel)
        plisResult.AddRange(plisArbeitsauftraege)
        plisResult.AddRange(plisArbeitsauftraegeProjekteNichtMehr)

        Return plisResult

    End Function

    ''' <summary>
    ''' Builds a site-diary activity list from up to two sources, appended in this order: wage time
    ''' entries, then work-progress entries. If both flags are false, the result is an empty list.
    ''' </summary>
    Public Shared Function GetDataBautagebuchTätigkeiten(pstrPrjNr As String, pbolReparatur As Boolean, pdatTagesdatum As Date, pbolLohnwerteEinlesen As Boolean, pbolArbeitsfortschritteEinlesen As Boolean) As List(Of DataObjectBautagebuchTätigkeit)

        Dim plisBautagebuchTätigkeiten As New List(Of DataObjectBautagebuchTätigkeit)

        If pbolLohnwerteEinlesen Then

            ' Zeiten aus Nachka_Lohnwerte lesen
            Dim pstrSQL As String = "select * from Nachka_Lohnwerte where PrjNr = @PrjNr and Reparatur = @Reparatur and Datum = @Tagesdatum order by ZeitKommt, ZeitGeht"
            Dim pdicParameters As New Dictionary(Of String, Object) From
            {
                {"PrjNr", pstrPrjNr},
                {"Reparatur", pbolReparatur},
                {"Tagesdatum", pdatTagesdatum}
            }

            Dim pdatsDaten As DataSet = AppSettings.DataAccess.DBSelectDS("Nachka", pstrSQL, pdicParameters)

            Dim pdatrZeile As DataRow
            Dim pDOBautagebuchTätigkeit As DataObjectBautagebuchTätigkeit
            For Each pdatrZeile In pdatsDaten.Tables(0).Rows

                pDOBautagebuchTätigkeit = New DataObjectBautagebuchTätigkeit
                pDOBautagebuchTätigkeit.Tätigkeit = Common.VB.Classes.DataAccess.CStr(pdatrZeile("Taetigkeit2"))
                pDOBautagebuchTätigkeit.ZeitKommt = Common.VB.Classes.DataAccess.CDate(pdatrZeile("ZeitKommt"))
                pDOBautagebuchTätigkeit.ZeitGeht = Common.VB.Classes.DataAccess.CDate(pdatrZeile("ZeitGeht"))
                ' The duration is taken from the computed time span of the object, after ZeitKommt
                ' and ZeitGeht have been set.
                pDOBautagebuchTätigkeit.Dauer = pDOBautagebuchTätigkeit.ZeitraumDauer

                plisBautagebuchTätigkeiten.Add(pDOBautagebuchTätigkeit)

            Next
        End If

        If pbolArbeitsfortschritteEinlesen Then

            ' The variant conditions treat NULL and 0 as the same current variant, so rows still
            ' join when one side stores 0 and the other stores NULL. The repair flag is not part
            ' of this query.
            Dim pstrSQL As String =
                "select " &
                    "af.Tagesdatum, " &
                    "af.Reihenfolge, " &
                    "af.Variante, " &
                    "af.PosSchluessel, " &
                    "af.AnzahlMitarbeiter, " &
                    "af.Stunden, " &
                    "pp.PosNr, " &
                    "pp.Bezeichnung " &
                "from Projek_Arbeitsfortschritt af " &
                "inner join Projek_Vormaske p on " &
                    "af.PrjNr = p.PrjNr and " &
                    "(af.Variante = p.AktVariante or af.Variante is null and p.AktVariante is null or af.Variante is null and p.AktVariante = 0 or af.Variante = 0 and p.AktVariante is null) " &
                "inner join Projek_Position2 pp on " &
                    "pp.PrjNr = p.PrjNr and " &
                    "pp.Schluessel = af.PosSchluessel and " &
                    "(pp.Variante = p.AktVariante or pp.Variante is null and p.AktVariante is null or pp.Variante is null and p.AktVariante = 0 or pp.Variante = 0 and p.AktVariante is null) " &
                "where af.PrjNr=@PrjNr and af.Tagesdatum=@Tagesdatum " &
                "order by pp.LfdNr, af.PosSchluessel, af.Reihenfolge desc"

            Dim pdicParameters As New Dictionary(Of String, Object) From
            {
                {"PrjNr", pstrPrjNr},
                {"Tagesdatum", pdatTagesdatum}
            }

            Dim pdatsDaten As DataSet = AppSettings.DataAccess.DBSelectDS("Projek", pstrSQL, pdicParameters)
            Dim plisPosSchlüssel As New List(Of String)

            Dim pdatrZeile As DataRow
            For Each pdatrZeile In pdatsDaten.Tables(0).Rows

                ' Only the first row for each position key is kept. Because rows are sorted by
                ' Reihenfolge descending within a key, the kept row is the one with the highest
                ' Reihenfolge.
                If Not plisPosSchlüssel.Contains(Common.VB.Classes.DataAccess.CStr(pdatrZeile("PosSchluessel"))) Then
                    plisPosSchlüssel.Add(Common.VB.Classes.DataAccess.CStr(pdatrZeile("PosSchluessel")))

                    Dim pobjBautagebuchTaetigkeitHinzufügen As New DataObjectBautagebuchTätigkeit

                    With pobjBautagebuchTaetigkeitHinzufügen
                        .Tätigkeit = Common.VB.Classes.DataAccess.CStr(pdatrZeile("Bezeichnung"))

                        ' Position
                        .PosNr = Common.VB.Classes.DataAccess.CStr(pdatrZeile("PosNr"))
                        ' An empty position number is replaced by a single space, so PosNr is
                        ' never empty.
                        If String.IsNullOrEmpty(.PosNr) Then .PosNr = " "

                        ' Dauer in Stunden vom Arbeitsfortschritt Werte übergeben
                        .Dauer = (Common.VB.Classes.DataAccess.CInt(pdatrZeile("AnzahlMitarbeiter")) * Common.VB.Classes.DataAccess.CDbl(pdatrZeile("Stunden")))

                    End With

                    plisBautagebuchTätigkeiten.Add(pobjBautagebuchTaetigkeitHinzufügen)

                End If

            Next

        End If

        Return plisBautagebuchTätigkeiten

    End Function

    ''' <summary>
    ''' Ermitteln aller DMS-Metadaten
    ''' </summary>
    Public Shared Function GetDataDmsDokumenteByDokumentGUIDs(plisDokumentGUIDs As List(Of String)) As List(Of Dokument)

        ' A null list throws, while an empty list returns an empty result without contacting the
        ' document archive.
        If IsNothing(plisDokumentGUIDs) Then
            Throw New ArgumentNullException(NameOf(plisDokumentGUIDs))
        End If

        If IsNothing(AppSettings.DokuMan) Then
            Throw New InvalidOperationException("Die Schnittstelle zu WinArchivDMS wurde noch nicht initialisiert.")
        End If

        If Not plisDokumentGUIDs.Any Then Return New List(Of Dokument)

        Dim pstrSQL As String
        ' Builds a filter for the document archive with one OR term per GUID. For example, GUIDs a
        ' and b give "FirmenNr=<n> AND (d.DokumentGUID='a' OR d.DokumentGUID='b')". Single quotes
        ' are doubled, and Nothing entries become empty strings.
        pstrSQL = String.Format("FirmenNr={0} AND (d.DokumentGUID='{1}')", AppSettings.FirmenNr, String.Join("' OR d.DokumentGUID='", plisDokumentGUIDs.Select(Function(g) If(g, "").Replace("'", "''"))))

        Dim plisDokumente As List(Of Dokument)
        plisDokumente = AppSettings.DokuMan.GetDokumenteBySQL(pstrSQL, False, False)
        ' DokuMan reports failures through LastError rather than by throwing, so the text is
        ' checked right after the call.
        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
            Throw New Exception("Fehler beim Laden der Dokumente", New Exception(AppSettings.DokuMan.LastError))
        End If

        Return plisDokumente
    End Function

    ''' <summary>
    ''' Loads all planning rows of one calendar year for the fixed project number used here,
    ''' optionally limited to one standard project index. On success the list is returned and
    ''' pstrErrorText is left unchanged. On any exception the message goes to pstrErrorText and the
    ''' result is Nothing.
    ''' </summary>
    Public Shared Function GetDataFehlzeitenJahr(pstrNummer As String, pintStdPrjIndex As Integer, pintJahr As Integer, ByRef pstrErrorText As String) As List(Of DataObjects.DataObjectProjektdaten)

        Dim pDOProjektdaten As DataObjectProjektdaten
        Dim pliste As New List(Of DataObjectProjektdaten)

        Try

            Dim pdicParameters As New Dictionary(Of String, Object)
            Dim pstrSQL As String = "SELECT * FROM Plan_Projektdaten WHERE PrjNr = @PrjNr and (Datum >= @DatumMin and Datum <= @DatumMax)"
            pdicParameters.Clear()
            pdicParameters.Add("PrjNr", "99999999")
            pdicParameters.Add("DatumMin", New Date(pintJahr, 1, 1))
            pdicParameters.Add("DatumMax", New Date(pintJahr, 12, 31))
            ' An index of 0 or less means no restriction by standard project.
            If pintStdPrjIndex > 0 Then
                pstrSQL = pstrSQL & " and StdPrjIndex = @StdPrjIndex"
                pdicParameters.Add("StdPrjIndex", pintStdPrjIndex)
            End If
            Dim pdatsDaten As DataSet = AppSettings.DataAccess.DBSelectDS("Plan", pstrSQL, pdicParameters)

            For Each pdatrZeile As DataRow In pdatsDaten.Tables(0).Rows

                pDOProjektdaten = New DataObjectProjektdaten
                With pDOProjektdaten
                    .GUID = Common.VB.Classes.DataAccess.CStr(pdatrZeile("GUID"))
                    .Datum = Common.VB.Classes.DataAccess.CDate(pdatrZeile("Datum"))
                    .Nummer = Common.VB.Classes.DataAccess.CStr(pdatrZeile("Nummer"))
                    .Dauer = Common.VB.Classes.DataAccess.CInt(pdatrZeile("Dauer"))
                    ' The index is read from the row as stored, and the column can be NULL because
                    ' the copy routine writes NULL for index 0, so CInt must handle a DBNull value
                    ' here.
                    .StdPrjIndex = Common.VB.Classes.DataAccess.CInt(pdatrZeile("StdPrjIndex"))
                End With
                pliste.Add(pDOProjektdaten)

            Next

            Return pliste

        Catch ex As Exception
            pstrErrorText = ex.Message
            Return Nothing
        End Try

    End Function

End Class
End Namespace
