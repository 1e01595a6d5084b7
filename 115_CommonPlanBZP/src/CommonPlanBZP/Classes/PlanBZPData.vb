' Reads and writes the planning data of the BZP module: projects and repairs in Plan_BZP_Projekte,
' construction phases in Plan_BZP_Bauphasen and daily plan entries in Plan_ProjektDaten. It also
' reads employees, labor records and the VelveLor project and repair masks. All members are Shared
' and keep no state between calls apart from the database and the holiday list in GlobalData.
' Projects flow from GetDataProjektAuswahlVelveLor through ImportPrjList and InsertProjektVelveLor
' into InsertNewProjekt, and CheckNachkalkulationProjektdaten chains these with the labor and plan
' reads to find labor entries that have no plan entry. A project is keyed by PrjNr plus the
' Reparatur flag, and many filters, for example in GetDataProjektPlanBZP and the UpdateProjekt
' methods, let Reparatur = False also match rows whose flag is NULL.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports CommonPlanBZP.DataObjects
Imports System.Collections.Generic
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace CommonPlanBZP.Classes
''' <summary>
''' Stateless data-access class: every member is Shared, so callers need no instance, and each
''' method either opens its own SqlConnection or goes through GlobalSettings.DataAccess.
''' </summary>
Public Class PlanBZPData

  ''' <summary>
  ''' Index band for vehicles in Plan_Fahrzeuge_Maschinen, 5000 to 5999 inclusive; GetMinFMIndex and
  ''' GetMaxFMIndex map ResourceTyp.Fahrzeug to it, and GetNewFMIndex hands out values only inside
  ''' it.
  ''' </summary>
  Private Const Fahrzeuge_Index_Min As Integer = 5000
  Private Const Fahrzeuge_Index_Max As Integer = 5999
  ''' <summary>
  ''' Machine band 6000 to 9999, adjacent to the vehicle band so the two never overlap; any other
  ''' ResourceTyp maps to 0 for both bounds.
  ''' </summary>
  Private Const Maschinen_Index_Min As Integer = 6000
  Private Const Maschinen_Index_Max As Integer = 9999

  ''' <summary>
  ''' Finds labor records in the period that have no matching plan entry and builds SQL to add them.
  ''' It reads the labor rows, imports from VelveLor any project or repair not yet in
  ''' Plan_BZP_Projekte, then looks for a plan row with the same date, project, repair flag and
  ''' employee number. It returns statement pairs without running them, or Nothing when there is
  ''' nothing to add or an error occurred.
  ''' </summary>
  Public Shared Function CheckNachkalkulationProjektdaten(pdatVon As Date, pdatBis As Date, ByRef pstrPrjListMissing As List(Of String), Optional ByRef pchkPrüfProtokollList As List(Of System.Windows.Controls.CheckBox) = Nothing, Optional pstrPrjNr As String = Nothing, Optional pbolReparatur As Boolean = False) As List(Of String)

    ' Collects the generated SQL statements; this list is the return value.
    Dim ParamList As New List(Of String)

    Try
      ' Reset before any early return, so the caller never sees entries left over from an earlier
      ' call.
      pstrPrjListMissing = New List(Of String)
      Dim strErrMsg As String = ""

      ' Alle Nachkalkulationsdaten zu dem angegebenen Zeitraum und ggf. PrjNr einlesen
      Dim dtLohnwerte As DataSet = GetDataLohnwerteZeitraum(pdatVon, pdatBis, strErrMsg, pstrPrjNr, pbolReparatur, Nothing)
      ' GetDataLohnwerteZeitraum reports failure through strErrMsg and returns a DataSet without
      ' tables, so the error must be checked before Tables(0) is touched.
      If Not String.IsNullOrEmpty(strErrMsg) Then
        Dim errmsg = "Fehler beim Einlesen der Lohnwerte."
        CdMsgBox.ShowMsg(errmsg, "Fehlermeldung", errmsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
        Return Nothing
      End If

      ' Wenn keine Datensätze in Nachka_Lohnwerte vorhanden sind, Ende.
      If dtLohnwerte.Tables(0).Rows.Count = 0 Then Return Nothing

      ' Alle (relevanten) Plandaten einlesen
      Dim PrjNr As String = String.Empty
      ' Loads all plan rows of the period for every project. PrjNr fills the ByRef error-text
      ' argument and String.Empty is the project number, so no project filter applies; the
      ' standard project 99999999 is included.
      Dim dtPrjDatenPlan As DataSet = GetDataProjektDatenZeitraum(PrjNr, String.Empty, False, pdatVon, pdatBis, True, True)

      ' Keys of plan entries already queued in this call, in the form PrjNr|date|Nummer.
      Dim PrjPlanList As New List(Of String)

      ' Kalkulierte Projekte einlesen, auch inaktive
      Dim ProjektPlanBZPList As List(Of DataObjectProjektPlanBZP) = GetDataProjektPlanBZP(PrjNr, Nothing, "", False)

      ' Prefixed keys of labor projects still missing from Plan_BZP_Projekte, each added only
      ' once.
      Dim PrjNrList As New List(Of String)

      ' Projekt-Liste aus VelveLor auslesen und Projekte in Plan_Projekte aktualisieren
      For Each rowPrjMonat As DataRow In dtLohnwerte.Tables(0).Rows
        Dim PrjNrMonat As String = DataAccess.CStr(rowPrjMonat("PrjNr")).Trim
        ' The standard project 99999999 is never imported.
        If PrjNrMonat = "99999999" Then Continue For

        Dim ReparaturMonat As Boolean = DataAccess.CBool(rowPrjMonat("Reparatur"))

        ' The key is a prefix plus the number, for example "R200" for a repair and "P100" for a
        ' project. This is the format GetDataProjektAuswahlVelveLor splits.
        If Not ProjektPlanBZPList.Any(Function(x As DataObjectProjektPlanBZP) x.PrjNr = PrjNrMonat And x.Reparatur = ReparaturMonat) AndAlso
           Not PrjNrList.Any(Function(x As String) x = (If(ReparaturMonat = True, "R", "P") & PrjNrMonat)) Then
          PrjNrList.Add((If(ReparaturMonat = True, "R", "P") & PrjNrMonat))
        End If
      Next

      If PrjNrList.Count > 0 Then
        ' Example: PrjNrList {"P100", "R200"} becomes "P100;R200", so one projects query and one
        ' repairs query fetch both.
        Dim strPrjNrauf As String = String.Join(";", PrjNrList)
        Dim pstbolSperre As Boolean? = Nothing
        Dim strmsg As String = ""
        ' ImportPrjList inserts every returned entry through InsertNewProjekt. The list is then
        ' reloaded so the check below sees the new projects; numbers VelveLor does not know stay
        ' absent and end up in pstrPrjListMissing.
        ImportPrjList(GetDataProjektAuswahlVelveLor(pstbolSperre, strmsg, strPrjNrauf, False))
        ProjektPlanBZPList = GetDataProjektPlanBZP(PrjNr, Nothing, "", False)
      End If

      ' All employees, active or not and without the exit-date check, so labor rows of former
      ' staff still resolve to an employee number.
      Dim MAList As List(Of DataObjectMitarbeiterVelvelor) = GetDataMitarbeiter(False, False)

      For Each rowLohnwerte As DataRow In dtLohnwerte.Tables(0).Rows

        ' Taskdatum abtesten
        Dim dateTaskdatum As Nullable(Of Date) = DataAccess.CDate(rowLohnwerte("Datum"))

        Dim LohnPrjNr As String = DataAccess.CStr(rowLohnwerte("PrjNr")).Trim
        Dim LohnReparatur As Boolean = DataAccess.CBool(rowLohnwerte("Reparatur"))
        Dim LohnMARecordNr As Integer = DataAccess.CInt(rowLohnwerte("MitarbeiterRecNr"))

        ' Rows lacking a date, a project number or an employee record number are skipped.
        If dateTaskdatum.HasValue And Not String.IsNullOrEmpty(LohnPrjNr) And LohnMARecordNr <> 0 Then

          ' The same dd.MM.yyyy text is used in the DataTable filter, in the duplicate key and in
          ' both SQL statements.
          Dim TaskDatum As String = dateTaskdatum.Value.ToString("dd.MM.yyyy")

          If LohnPrjNr <> "99999999" Then

            ' Check: PrjNr, MitarbeiterNummer und Reparatur-Kennzeichen müssen übereinstimmen
            Dim Mitarbeiter = MAList.FirstOrDefault(Function(x As DataObjectMitarbeiterVelvelor) x.RecordNr = LohnMARecordNr)
            ' Labor rows whose MitarbeiterRecNr has no employee in SMitarb_Stammdaten are skipped
            ' without a message.
            If Not IsNothing(Mitarbeiter) Then
              Dim MANummer As String = Mitarbeiter.Nummer

              ' Filter for DataTable.Select; EscapeLiteral doubles quotes so values containing a
              ' quote still form valid literals. Example: project 100, not a repair, employee 12
              ' gives ... AND PrjNr = '100' AND Reparatur = 'FALSE' AND Nummer = '12'.
              Dim str As String = "Datum = '" & TaskDatum & "' AND PrjNr = '" & EscapeLiteral(LohnPrjNr) & "' AND Reparatur = " & If(LohnReparatur, "'TRUE'", "'FALSE'") & " AND Nummer = '" & EscapeLiteral(MANummer) & "'"

              ' If the plan query failed, dtPrjDatenPlan is Nothing and this line throws; the
              ' Catch below then shows the error and returns Nothing.
              Dim Rows As DataRow() = dtPrjDatenPlan.Tables(0).[Select](str)

              Dim Create As Boolean = True
              ' Only labor rows with no matching plan row at all produce statements.
              If Rows.Length = 0 Then

                ' A project that is still not a BZP project after the import gets no statements;
                ' its number goes into pstrPrjListMissing once, as a bare number without the R or
                ' P prefix.
                If IsNothing(ProjektPlanBZPList.Find(Function(x As DataObjectProjektPlanBZP) x.PrjNr = LohnPrjNr And x.Reparatur = LohnReparatur)) Then
                  Create = False
                  If IsNothing(pstrPrjListMissing.Find(Function(x As String) x = LohnPrjNr)) Then pstrPrjListMissing.Add(LohnPrjNr)
                End If

                If Create Then

                  ' Several labor rows for the same project, day and employee yield one insert
                  ' pair, e.g. key 100|dd.MM.yyyy|12. The key has no repair flag, so a project and
                  ' a repair with the same number, day and employee share one entry.
                  Dim strPrjPlan As String = LohnPrjNr & "|" & TaskDatum & "|" & MANummer

                  ' Projekt bereits auf der Liste?
                  If IsNothing(PrjPlanList.Find(Function(x As String) x = strPrjPlan)) Then

                    ' Projekt der Liste hinzufügen
                    Dim NewGuid As String = System.Guid.NewGuid.ToString
                    ' Left empty, so the new plan row is not tied to any phase in
                    ' Plan_BZP_Bauphasen.
                    Dim BZPGUID As String = String.Empty

                    ' Projektdaten mit neuer GUID in Plan-Datenbank anlegen
                    Dim strPlanProjektdatenInsert As String = "INSERT INTO Plan_ProjektDaten " +
                                                "(GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, Bezeichnung, StdPrjIndex) " +
                                                "VALUES " +
                                                "('" & NewGuid & "', '" & EscapeLiteral(LohnPrjNr) & "', '" & TaskDatum & "', 0, '" & EscapeLiteral(MANummer) & "', 3, 'false', 'false', 'true', 'true', 0, '" & EscapeLiteral(BZPGUID) & "', '" & If(LohnReparatur, "True", "False") & "', '" & String.Empty & "', 0)"

                    ' Statements are appended in pairs, insert first, so the returned list keeps
                    ' that order for each labor entry.
                    ParamList.Add(strPlanProjektdatenInsert)

                    ' Erfasste Projektdaten löschen
                    Dim strSQLNew As String = "DELETE TOP(1) FROM Plan_ProjektDaten WHERE PrjNr = '" & EscapeLiteral(LohnPrjNr) & "' AND Reparatur = '" & If(LohnReparatur, "True", "False") & "' AND Datum = '" & TaskDatum & "' AND Nummer = '9999'"
                    ' Removes at most one row with Nummer '9999' for the same project, repair flag
                    ' and day; when none exists the DELETE affects nothing.
                    ParamList.Add(strSQLNew)

                    PrjPlanList.Add(strPrjPlan)

                    ' Projekt-Check für Vorschau erfassen
                    If Not IsNothing(pchkPrüfProtokollList) Then
                      ' Tag holds the insert and the delete statement joined by "|", and the
                      ' checkbox starts checked; Name1 of the employee is shown in the text.
                      pchkPrüfProtokollList.Add(New System.Windows.Controls.CheckBox With {
                                                .IsChecked = True,
                                                .Content = "Projekt: " & LohnPrjNr & " - Datum: " & TaskDatum & " - Mitarbeiter: " & Mitarbeiter.Name1,
                                                .Tag = strPlanProjektdatenInsert & "|" & strSQLNew})
                    End If

                  End If
                End If
              End If
            End If
          End If
        End If

      Next

      ' An empty result is reported as Nothing, not as an empty list, so callers must test for
      ' Nothing.
      If ParamList.Count = 0 Then
        Return Nothing
      Else

        Return ParamList
      End If

    Catch ex As Exception
      ' Any exception is shown to the user here and turned into Nothing, which the caller cannot
      ' tell apart from 'nothing to add'.
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Nothing and "" both give "", so callers can concatenate the result without a null check;
  ''' example: a'b becomes a''b.
  ''' </summary>
  Private Shared Function EscapeLiteral(pstrValue As String) As String
    ' Hochkommas für die Verwendung in einem Zeichenketten-Literal verdoppeln
    If String.IsNullOrEmpty(pstrValue) Then Return String.Empty
    Return pstrValue.Replace("'", "''")
  End Function

  ''' <summary>
  ''' Returns the distinct FM_Index values already used inside the band of the given resource type,
  ''' in ascending order. A type whose maximum is 0 has no band and gets an empty list without a
  ''' query.
  ''' </summary>
  Public Shared Function GetDataFMIndexList(penuResourceTyp As ResourceTyp) As List(Of Integer)
    ' Liste der verfügbaren FM_Index

    Dim intFM_Index_Min As Integer = GetMinFMIndex(penuResourceTyp)
    Dim intFM_Index_Max As Integer = GetMaxFMIndex(penuResourceTyp)
    Dim strSQL As String
    Dim DataParam As Dictionary(Of String, Object)
    Dim dt As DataSet
    Dim intValueList As List(Of Integer)

    If intFM_Index_Max = 0 Then
      Return New List(Of Integer)

    Else
      strSQL = "select distinct FM_Index from Plan_Fahrzeuge_Maschinen where FM_Index >= @MinFMIndex and FM_Index <= @MaxFMIndex order by FM_Index"
      DataParam = New Dictionary(Of String, Object)
      DataParam.Add("MinFMIndex", intFM_Index_Min)
      DataParam.Add("MaxFMIndex", intFM_Index_Max)
      ' The band bounds go in as parameters, which keeps vehicle and machine indexes apart in the
      ' shared table.
      dt = GlobalSettings.DataAccess.DBSelectDS("Plan", strSQL, DataParam)

      ' Liste mit den IDs der Datenzeilen anlegen
      intValueList = New List(Of Integer)

      For Each row As DataRow In dt.Tables(0).Rows
        intValueList.Add(DataAccess.CInt(row("FM_Index")))
      Next

      Return intValueList

    End If

  End Function

  ''' <summary>
  ''' Loads all firms through the repository. A non-empty error text becomes an exception whose
  ''' InnerException carries that text, so callers must handle exceptions rather than check the
  ''' result.
  ''' </summary>
  Public Shared Function GetDataFirmen() As List(Of VelvelorFirma)
    'Get List of all firms
    Dim repo As New VelvelorFirmaRepository(GlobalSettings.DataAccess)
    Dim strErrMsg As String = ""

    Dim firmen As List(Of VelvelorFirma) = repo.GetList(strErrMsg)
    If Not String.IsNullOrEmpty(strErrMsg) Then
      Throw New Exception("Fehler beim Laden der Firmen", New Exception(strErrMsg))
    End If

    Return firmen
  End Function

  ''' <summary>
  ''' Reads Datum, PrjNr, Reparatur and MitarbeiterRecNr from Nachka_Lohnwerte. Every filter is
  ''' optional and appended to WHERE 1=1, so with no arguments the whole table is returned; both
  ''' date bounds are cut to midnight first. On failure the message goes to prefstrErrMsg and an
  ''' empty DataSet without tables is returned.
  ''' </summary>
  Public Shared Function GetDataLohnwerteZeitraum(pdatStichtagVon As Nullable(Of Date), pdatStichtagBis As Nullable(Of Date), ByRef prefstrErrMsg As String, Optional pstrPrjNr As String = Nothing, Optional pbolReparatur As Boolean = False, Optional pintMitarbeiterRecNr As Nullable(Of Integer) = Nothing) As System.Data.DataSet

    prefstrErrMsg = ""

    Try
      Dim strSQL As String
      Dim DataParam As New Dictionary(Of String, Object)

      strSQL = "SELECT Datum, PrjNr, Reparatur, MitarbeiterRecNr FROM Nachka_Lohnwerte WHERE 1=1"
      If pdatStichtagVon.HasValue Then
        strSQL &= " AND Datum >= @DatumVon"
        DataParam.Add("DatumVon", pdatStichtagVon.Value.Date)
      End If
      If pdatStichtagBis.HasValue Then
        strSQL &= " AND Datum <= @DatumBis"
        DataParam.Add("DatumBis", pdatStichtagBis.Value.Date)
      End If
      If Not IsNothing(pstrPrjNr) Then
        strSQL &= " AND PrjNr = @PrjNr"
        ' The repair filter is only added together with a project number. For pbolReparatur =
        ' False it becomes (Reparatur = @Reparatur OR Reparatur IS NULL), so rows without a flag
        ' count as projects.
        strSQL &= " AND (Reparatur = @Reparatur" & If(pbolReparatur = False, " OR Reparatur IS NULL)", ")")
        DataParam.Add("PrjNr", pstrPrjNr)
        DataParam.Add("Reparatur", pbolReparatur)
      End If
      If Not IsNothing(pintMitarbeiterRecNr) Then
        strSQL &= " AND MitarbeiterRecNr = @MitarbeiterRecNr"
        DataParam.Add("MitarbeiterRecNr", pintMitarbeiterRecNr)
      End If

      Return GlobalSettings.DataAccess.DBSelectDS("Nachka", strSQL, DataParam)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return New DataSet
    End Try

  End Function

  ''' <summary>
  ''' Loads employees ordered by Name1. pbolAktiv limits the result to Aktiv = 'True'.
  ''' pbolCheckEinAustritt drops employees whose DatumAustritt lies before today; an exit today or
  ''' later, or none, keeps them. Query errors are not caught here.
  ''' </summary>
  Public Shared Function GetDataMitarbeiter(pbolAktiv As Boolean, pbolCheckEinAustritt As Boolean) As List(Of DataObjectMitarbeiterVelvelor)

    Dim MAList As New List(Of DataObjectMitarbeiterVelvelor)
    Dim dt As New DataSet
    Dim strQuery As String

    strQuery = "SELECT Aktiv, BildPfad, DatumAustritt, DatumEintritt, Geburtstag, Name1, Nummer, RecordNr, " &
               "Status, UrlaubGesamt, UrlaubGenommen, UrlaubRestVorjahr " &
               "FROM SMitarb_Stammdaten "
    If pbolAktiv = True Then
      strQuery = strQuery & "WHERE Aktiv = 'True' "
    End If
    strQuery = strQuery & "ORDER BY Name1"

    Dim Conn As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
    Dim Command As SqlCommand = New SqlCommand(strQuery, Conn)
    Dim Adapter As New SqlDataAdapter()

    Conn.Open()
    Adapter.SelectCommand = Command

    ' Fill loads the rows into dt.Tables(0); the connection is closed right after, and the mapping
    ' below works on the disconnected copy.
    Adapter.Fill(dt)

    Conn.Close()
    Conn = Nothing

    For Each row As DataRow In dt.Tables(0).Rows

      ' Austritt bei Plananlage berücksichtigen?
      Dim datEintritt As Date? = Nothing
      Dim bolWeiter As Boolean = True
      If pbolCheckEinAustritt = True Then
        ' datEintritt holds the exit date DatumAustritt here.
        datEintritt = DataAccess.CDate(row("DatumAustritt"))
        If datEintritt.HasValue Then
          If datEintritt.Value < Date.Today Then
            bolWeiter = False
          End If
        End If
      End If

      If bolWeiter Then
        MAList.Add(New DataObjectMitarbeiterVelvelor With {
                   .Aktiv = DataAccess.CBool(row("Aktiv")),
                   .BildPfad = DataAccess.CStr(row("BildPfad")),
                   .DatumAustritt = DataAccess.CDate(row("DatumAustritt")),
                   .DatumEintritt = DataAccess.CDate(row("DatumEintritt")),
                   .Geburtstag = DataAccess.CDate(row("Geburtstag")),
                   .Name1 = DataAccess.CStr(row("Name1")),
                   .Nummer = DataAccess.CStr(row("Nummer")),
                   .RecordNr = DataAccess.CLng(row("RecordNr")),
                   .Status = DataAccess.CInt(row("Status")),
                   .UrlaubGesamt = DataAccess.CDbl(row("UrlaubGesamt")),
                   .UrlaubGenommen = DataAccess.CDbl(row("UrlaubGenommen")),
                   .UrlaubRestVorjahr = DataAccess.CDbl(row("UrlaubRestVorjahr"))})
      End If
    Next

    Return MAList

  End Function

  ''' <summary>
  ''' Fixed list of employee status codes 0 to 10, of which only code 3 has InAusbildung = True.
  ''' Each call builds a new list, so callers may change it.
  ''' </summary>
  Public Shared Function GetDataMitarbeiterStatus() As List(Of DataObjectMitarbeiterStatus)

    Return New List(Of DataObjectMitarbeiterStatus) From {
      New DataObjectMitarbeiterStatus With {.Nummer = 0, .Bezeichnung = "Arbeiter", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 1, .Bezeichnung = "techn. Leiter", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 2, .Bezeichnung = "Bauleiter", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 3, .Bezeichnung = "Azubi", .InAusbildung = True},
      New DataObjectMitarbeiterStatus With {.Nummer = 4, .Bezeichnung = "Angestellter", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 5, .Bezeichnung = "Meister", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 6, .Bezeichnung = "Vorarbeiter", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 7, .Bezeichnung = "Facharbeiter", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 8, .Bezeichnung = "Helfer", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 9, .Bezeichnung = "Kolonnenführer", .InAusbildung = False},
      New DataObjectMitarbeiterStatus With {.Nummer = 10, .Bezeichnung = "Leiharbeiter", .InAusbildung = False}}

  End Function

  ''' <summary>
  ''' Reads repairs from Repara_Vormaske and projects from Projek_Vormaske into one list, repairs
  ''' first, each ordered by number. pbolReparatur Nothing reads both, True only repairs, False only
  ''' projects. On failure the text goes to prefstrErrorText and an empty list is returned.
  ''' </summary>
  Public Shared Function GetDataProjektAuswahlVelveLor(Optional pbolReparatur As Boolean? = Nothing, Optional ByRef prefstrErrorText As String = "", Optional pstrPrjRepNrListe As String = "", Optional pbolKeineAbgeschlossenenProjekte As Boolean = False) As List(Of DataObjectProjektAuswahlVelveLor)
    ' Projekt-Liste aus VelveLor auslesen, ggf. nur Projekte oder Reparaturen oder nur in der Liste pstrPrjRepNrListe

    prefstrErrorText = ""

    Try
      Dim ProjektList As New List(Of DataObjectProjektAuswahlVelveLor)
      Dim dt As List(Of DataRow) = New List(Of DataRow)

      ' With Nothing, Not HasValue is True and decides the Or, so the nullable comparison never
      ' blocks this branch.
      If Not pbolReparatur.HasValue Or pbolReparatur = True Then

        ' Reparaturen aus Repara_Vormaske einlesen
        Dim strSQL As String = "select 1 As Reparatur, " &
                               "RepNr As Nr, " &
                               "RepBezeichnung As Bezeichnung, " &
                               "RepSuchbegriff As Suchbegriff, " &
                               "HAnrede, " &
                               "HName1, HName2, HNr, HStraße, HPLZ, HOrt, HTelefon, BNr, " &
                               "Sachbearbeiter, Status, " &
                               "0 As AktVariante, " &
                               "'' As ArchAdresse, " &
                               "'' As HNKZ from Repara_Vormaske"
        Dim RepNrList As List(Of String)
        Dim DataParamRep As Dictionary(Of String, Object) = Nothing

        If Not String.IsNullOrEmpty(pstrPrjRepNrListe) Then

          ' With a number list, WHERE 1=0 matches nothing on its own and only the OR IN clause
          ' admits rows, so a list without any R entry returns no repairs.
          strSQL = strSQL & " where 1=0"

          Dim pstrRepNrList As String() = pstrPrjRepNrListe.Split(";"c)

          ' Takes entries starting with R and removes the prefix with the 1-based Mid; "R200;P100"
          ' gives RepNr0 = "200".
          RepNrList = pstrRepNrList.Where(Function(nr) Left(nr, 1) = "R").Select(Function(nr) Mid(nr, 2)).ToList

          If RepNrList.Count > 0 Then
            DataParamRep = New Dictionary(Of String, Object)
            For intIdx As Integer = 0 To RepNrList.Count - 1
              DataParamRep.Add("RepNr" & intIdx.ToString, RepNrList(intIdx))
            Next
            ' One parameter per number, e.g. RepNr in (@RepNr0, @RepNr1).
            strSQL &= " or RepNr in (" & String.Join(", ", DataParamRep.Keys.Select(Function(key) "@" & key)) & ")"
          End If

        End If

        strSQL &= " ORDER BY RepNr"
        Dim dtRepara As DataSet = GlobalSettings.DataAccess.DBSelectDS("Repara", strSQL, DataParamRep)

        For Each row As DataRow In dtRepara.Tables(0).Rows
          dt.Add(row)

        Next

      End If

      ' Same logic for projects; this branch runs for Nothing or False.
      If Not pbolReparatur.HasValue Or pbolReparatur = False Then

        ' Projekte aus Projek_Vormaske einlesen
        Dim strSQL As String = "select 0 As Reparatur, " &
                               "PrjNr As Nr, " &
                               "PrjBezeichnung As Bezeichnung, " &
                               "PrjSuchbegriff As Suchbegriff, " &
                               "HAnrede, " &
                               "HName1, HName2, HNr, HStraße, HPLZ, HOrt, HTelefon, BNr, " &
                               "Sachbearbeiter, Status, " &
                               "AktVariante, " &
                               "ArchAdresse, " &
                               "HNKZ from Projek_Vormaske"

        Dim PrjNrList As List(Of String)
        Dim DataParamPrj As Dictionary(Of String, Object) = Nothing

        If Not String.IsNullOrEmpty(pstrPrjRepNrListe) Then

          strSQL = strSQL & " where 1=0"

          Dim pstrRepNrList As String() = pstrPrjRepNrListe.Split(";"c)

          ' Only P entries count here; "R200;P100" gives PrjNr0 = "100".
          PrjNrList = pstrRepNrList.Where(Function(nr) Left(nr, 1) = "P").Select(Function(nr) Mid(nr, 2)).ToList

          If PrjNrList.Count > 0 Then
            DataParamPrj = New Dictionary(Of String, Object)
            For intIdx As Integer = 0 To PrjNrList.Count - 1
              DataParamPrj.Add("PrjNr" & intIdx.ToString, PrjNrList(intIdx))
            Next
            strSQL &= " or PrjNr in (" & String.Join(", ", DataParamPrj.Keys.Select(Function(key) "@" & key)) & ")"
          End If

        End If

        strSQL &= " ORDER BY PrjNr"
        Dim dtProjekt As DataSet = GlobalSettings.DataAccess.DBSelectDS("Projek", strSQL, DataParamPrj)

        For Each row As DataRow In dtProjekt.Tables(0).Rows
          dt.Add(row)
        Next

      End If

      For Each row In dt

        Dim Status As String = DataAccess.CStr(row("Status"))

        ' With pbolKeineAbgeschlossenenProjekte, rows whose status contains either invoice phrase
        ' are dropped; Contains is case-sensitive.
        If pbolKeineAbgeschlossenenProjekte And (Status.Contains("Schlußrechnung gedruckt") Or Status.Contains("Rechnung gedruckt")) Then
          Continue For
        End If

        Dim sTelList As String()
        ' HTelefon holds several numbers separated by »; blank parts are dropped and each kept
        ' part is followed by one space, e.g. "123»»456" gives "123 456 ".
        sTelList = DataAccess.CStr(row("HTelefon")).Split("»"c)
        Dim strTel As String = ""
        For Each sTel As String In sTelList
          If Not String.IsNullOrEmpty(sTel.Trim) Then strTel = strTel & sTel & Space(1)
        Next

        Dim strArchAdresse = DataAccess.CStr(row("ArchAdresse"))
        ' Only the text before the first » is kept, e.g. "A»B" gives "A"; without a » the value is
        ' unchanged.
        If strArchAdresse.IndexOf("»") >= 0 Then
          strArchAdresse = Left(strArchAdresse, strArchAdresse.IndexOf("»"))
        End If

        ' Reparatur comes from the constant 1 or 0 column, which CBool turns into True or False.
        ProjektList.Add(New DataObjectProjektAuswahlVelveLor With {.Reparatur = DataAccess.CBool(row("Reparatur")),
                        .PrjNr = DataAccess.CStr(row("Nr")),
                        .PrjBezeichnung = DataAccess.CStr(row("Bezeichnung")),
                        .PrjSuchbegriff = DataAccess.CStr(row("Suchbegriff")),
                        .HAnrede = DataAccess.CStr(row("HAnrede")),
                        .HName1 = DataAccess.CStr(row("HName1")),
                        .HName2 = DataAccess.CStr(row("HName2")),
                        .HNr = DataAccess.CStr(row("HNr")),
                        .HStraße = DataAccess.CStr(row("HStraße")),
                        .HPLZ = DataAccess.CStr(row("HPLZ")),
                        .HOrt = DataAccess.CStr(row("HOrt")),
                        .HTelefon = strTel,
                        .BNr = DataAccess.CStr(row("BNr")),
                        .Sachbearbeiter = DataAccess.CStr(row("Sachbearbeiter")),
                        .AktVariante = DataAccess.CInt(row("AktVariante")),
                        .ArchAdresse = strArchAdresse,
                        .HNKZ = DataAccess.CStr(row("HNKZ")),
                        .SelectAll = "*"})

      Next

      Return ProjektList

    Catch ex As Exception
      prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
      Return New List(Of DataObjectProjektAuswahlVelveLor)
    End Try

  End Function

  ''' <summary>
  ''' Reads Plan_ProjektDaten ordered by PrjNr and Datum. A non-blank pstrPrjNr filters on that
  ''' number and the exact Reparatur text, without a NULL match. pbolDateFilter adds an inclusive
  ''' range as dd.MM.yyyy literals, and pbolMitStandardProjekt = False excludes 99999999. pstrPrjNr
  ''' must not be Nothing, because Trim runs before the Try.
  ''' </summary>
  Public Shared Function GetDataProjektDatenZeitraum(ByRef pstrErrMsg As String, Optional pstrPrjNr As String = "", Optional pbolReparatur As Boolean = False, Optional pdatStart As Date = Nothing, Optional pdatEnd As Date = Nothing, Optional pbolDateFilter As Boolean = False, Optional pbolMitStandardProjekt As Boolean = True) As System.Data.DataSet

    Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten "

    If pstrPrjNr.Trim.Length > 0 Then
      strSQL = strSQL & "WHERE PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "' "
    End If

    If pbolDateFilter = True Then
      ' WHERE is added only if no earlier clause added it; otherwise AND joins the conditions.
      If strSQL.Contains("WHERE") = False Then
        strSQL = strSQL & "WHERE"
      Else
        strSQL = strSQL & " AND "
      End If
      strSQL = strSQL & " (Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatEnd.ToString("dd.MM.yyyy") & "')"
    End If

    If pbolMitStandardProjekt = False Then
      If strSQL.Contains("WHERE") = False Then
        strSQL = strSQL & "WHERE"
      Else
        strSQL = strSQL & " AND "
      End If
      strSQL = strSQL & " PrjNr <> '99999999'"
    End If

    strSQL &= " ORDER BY PrjNr, Datum"

    Dim dt = New DataSet()

    Try
      Dim Conn As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
      Dim Command As SqlCommand = New SqlCommand(strSQL, Conn)
      ' @PrjNr is always added; without the project clause the parameter is unused.
      Command.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
      Dim Adapter As New SqlDataAdapter()

      Conn.Open()
      Adapter.SelectCommand = Command

      Adapter.Fill(dt)

      Conn.Close()
      Conn = Nothing

      Return dt

    Catch ex As Exception
      ' On failure Nothing is returned, not an empty DataSet, so callers must test for it before
      ' Tables(0); on success pstrErrMsg is left as passed in.
      pstrErrMsg = ex.Message
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Maps Plan_BZP_Projekte rows to DataObjectProjektPlanBZP ordered by PrjNr. pbolAktiviert
  ''' Nothing adds no filter, because a comparison with Nothing is not True in an If. A non-empty
  ''' pstrPrjNr filters on number and repair flag, where False also matches NULL.
  ''' </summary>
  Public Shared Function GetDataProjektPlanBZP(ByRef prefstrErrorText As String, pbolAktiviert As Boolean?, Optional pstrPrjNr As String = "", Optional pbolReparatur As Boolean = False) As List(Of DataObjectProjektPlanBZP)
    ' Projekt-Liste aus Datenbank Plan_BZP_Projekte
    ' Optionaler Filter Aktiviert, sonst alle Projekte

    prefstrErrorText = ""

    Try
      Dim PrjList As New List(Of DataObjectProjektPlanBZP)
      Dim strSQL As String = "SELECT * FROM Plan_BZP_Projekte WHERE 1=1"
      Dim checkAktiviert As String = "(Aktiviert = 'TRUE')"
      Dim dt As DataSet

      If pbolAktiviert = True Then
        strSQL = strSQL & " AND " & checkAktiviert
      End If
      If pbolAktiviert = False Then
        strSQL = strSQL & " AND NOT " & checkAktiviert
      End If
      If Not String.IsNullOrEmpty(pstrPrjNr) Then
        strSQL = strSQL & " AND PrjNr = @PrjNr"
        ' Example for project 100, not a repair: AND PrjNr = @PrjNr AND (Reparatur = 'FALSE' OR
        ' Reparatur IS NULL).
        strSQL = strSQL & " AND (Reparatur = " & If(pbolReparatur, "'TRUE'", "'FALSE'") & If(pbolReparatur = False, " OR Reparatur IS NULL)", ")")
      End If
      strSQL &= " ORDER BY PrjNr"

      dt = New DataSet

      Dim Conn As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
      Dim Command As SqlCommand = New SqlCommand(strSQL, Conn)
      ' The parameter is added only when the clause above uses it.
      If Not String.IsNullOrEmpty(pstrPrjNr) Then Command.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
      Dim Adapter As New SqlDataAdapter()

      Conn.Open()
      Adapter.SelectCommand = Command

      Adapter.Fill(dt)

      For Each row As DataRow In dt.Tables(0).Rows
        Dim NewPrj As New DataObjectProjektPlanBZP
        NewPrj.Aktiviert = DataAccess.CBool(row("Aktiviert"))
        NewPrj.Arbeitsauftrag = DataAccess.CBool(row("Arbeitsauftrag"))
        NewPrj.BauleiterPersNr = DataAccess.CStr(row("BauleiterPersNr"))
        NewPrj.InAktivGültigAb = DataAccess.CDate(row("InAktivGültigAb"))
        NewPrj.Kunde = DataAccess.CStr(row("Kunde"))
        NewPrj.KundenNr = DataAccess.CStr(row("KundenNr"))
        NewPrj.LKZ = DataAccess.CStr(row("LKZ"))
        NewPrj.NachtragSchlüssel = DataAccess.CStr(row("NachtragSchlüssel"))
        NewPrj.PLZ = DataAccess.CStr(row("PLZ"))
        NewPrj.PrjBezeichnung = DataAccess.CStr(row("PrjBezeichnung"))
        NewPrj.PrjEndeFix = DataAccess.CDate(row("PrjEndeFix"))
        NewPrj.PrjNr = DataAccess.CStr(row("PrjNr"))
        NewPrj.Reparatur = DataAccess.CBool(row("Reparatur"))
        NewPrj.Sonderfall = DataAccess.CInt(row("Sonderfall"))
        NewPrj.StundenImport = DataAccess.CDbl(row("StundenImport"))
        NewPrj.Suchbegriff = DataAccess.CStr(row("Suchbegriff"))
        NewPrj.Telefon = DataAccess.CStr(row("Telefon"))
        NewPrj.Pinned = DataAccess.CBool(row("Pinned"))
        NewPrj.Arbeitsauftrag = DataAccess.CBool(row("Arbeitsauftrag"))
        PrjList.Add(NewPrj)
      Next

      Conn.Close()
      Conn = Nothing

      Return PrjList

    Catch ex As Exception
      ' Errors give an empty list plus text in prefstrErrorText, so an empty list alone does not
      ' show whether the table is empty or the read failed.
      prefstrErrorText = ErrorHelper.GetErrMsg(ex, False)
      Return New List(Of DataObjectProjektPlanBZP)
    End Try

  End Function

  ''' <summary>
  ''' Upper bound of the band for the resource type; 0 for a type without a band, which
  ''' GetDataFMIndexList treats as 'no indexes'.
  ''' </summary>
  Public Shared Function GetMaxFMIndex(penuResTyp As ResourceTyp) As Integer

    Select Case penuResTyp
      Case ResourceTyp.Fahrzeug
        Return Fahrzeuge_Index_Max

      Case ResourceTyp.Maschine
        Return Maschinen_Index_Max

      Case Else
        Return 0
    End Select

  End Function

  ''' <summary>
  ''' Lower bound of the band; 0 for a type without one.
  ''' </summary>
  Public Shared Function GetMinFMIndex(penuResTyp As ResourceTyp) As Integer

    Select Case penuResTyp
      Case ResourceTyp.Fahrzeug
        Return Fahrzeuge_Index_Min

      Case ResourceTyp.Maschine
        Return Maschinen_Index_Min

      Case Else
        Return 0
    End Select

  End Function

  ''' <summary>
  ''' Returns the lowest unused index of the band by scanning the sorted used indexes for the first
  ''' position where the value differs from Min + i. Example for vehicles with 5000, 5001 and 5003
  ''' in use: at i = 2, 5003 differs from 5002, so 5002 is returned. With only 5000 and 5001 there
  ''' is no gap and Last + 1 = 5002 results.
  ''' </summary>
  Public Shared Function GetNewFMIndex(penuResTyp As ResourceTyp) As Integer
    ' Neuen, freien Index ermitteln

    Dim intFM_Index_Min As Integer = PlanBZPData.GetMinFMIndex(penuResTyp)
    Dim intFM_Index_Max As Integer = PlanBZPData.GetMaxFMIndex(penuResTyp)
    Dim intValueList As List(Of Integer) = PlanBZPData.GetDataFMIndexList(penuResTyp)
    ' Sorting here keeps the gap scan independent of the query's ORDER BY.
    Dim sortedList As List(Of Integer) = intValueList.OrderBy(Function(i) i).ToList
    Dim intNewIndex As Integer

    ' An empty band returns Min; a type without a band also lands here and gets 0.
    If sortedList.Count = 0 Then
      Return intFM_Index_Min
    End If

    For i As Integer = 0 To sortedList.Count - 1
      ' The values are distinct and none is below Min, so the first mismatch marks the smallest
      ' free index.
      If sortedList(i) <> intFM_Index_Min + i Then
        Return intFM_Index_Min + i
      End If
    Next

    intNewIndex = sortedList.Last + 1

    ' Reached only when every index from Min up to Last is used; with all of 5000 to 5999 taken,
    ' 6000 results and the exception is thrown.
    If intNewIndex < intFM_Index_Min Or intNewIndex > intFM_Index_Max Then
      Throw New IndexOutOfRangeException($"ungültiger {penuResTyp}-FM_Index: {intNewIndex}, Min: {intFM_Index_Min}, Max: {intFM_Index_Max}")
    End If

    Return intNewIndex

  End Function

  ''' <summary>
  ''' Looks up country and postal code of a construction site in SKunde_Baustellen and returns them
  ''' as "Land-PLZ", e.g. D and 12345 give "D-12345". Returns an empty string when either argument
  ''' is empty or no row matches; only the first row is used.
  ''' </summary>
  Public Shared Function GetPLZBaustelle(pstrKundenNr As String, pstrBaustellenNr As String) As String

    ' PLZ aus Kundendatenbank für Baustelle auslesen
    If Not String.IsNullOrEmpty(pstrKundenNr) And Not String.IsNullOrEmpty(pstrBaustellenNr) Then
      If pstrKundenNr.StartsWith("K") Or pstrKundenNr.StartsWith("I") Then
        pstrKundenNr = pstrKundenNr.Substring(1)
      End If
      Dim ConnectionK As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
      ConnectionK.Open()
      Dim CommandK As SqlCommand = New SqlCommand("SELECT Land, PLZ FROM SKunde_Baustellen WHERE KundenNr = @KundenNr AND BaustellenNr = @BaustellenNr", ConnectionK)
      CommandK.Parameters.AddWithValue("@KundenNr", pstrKundenNr)
      CommandK.Parameters.AddWithValue("@BaustellenNr", pstrBaustellenNr)
      Dim AdapterK As New SqlDataAdapter
      Dim dtK As New DataSet
      AdapterK.SelectCommand = CommandK
      AdapterK.Fill(dtK)
      ConnectionK.Close()
      If dtK.Tables(0).Rows.Count > 0 Then
        Dim rowK As DataRow = dtK.Tables(0).Rows(0)
        Return DataAccess.CStr(DataAccess.CStr(rowK("Land")) & "-" & DataAccess.CStr(rowK("PLZ")))
      End If
    End If

    Return String.Empty

  End Function

  ''' <summary>
  ''' Inserts each entry with default extras: Sonderfall 0, no site manager, no supplement key, 0
  ''' hours, no fixed end and no work order. InsertNewProjekt deletes before it inserts, so
  ''' importing an existing project replaces its row and resets those fields and Aktiviert.
  ''' </summary>
  Public Shared Sub ImportPrjList(pPrjList As List(Of DataObjectProjektAuswahlVelveLor))

    For Each Projekt As DataObjectProjektAuswahlVelveLor In pPrjList
      InsertProjektVelveLor(Projekt, 0, "", "", 0, Nothing, False)
    Next

  End Sub

  ''' <summary>
  ''' Inserts phases into Plan_BZP_Bauphasen and, per phase, one Plan_Projektdaten row for each
  ''' employee number in MitarbeiterNachkalk, all on one connection. A phase and its plan rows share
  ''' one BZPGUID, which links them. Statements run one at a time without a transaction, so rows
  ''' written before an exception remain; the Finally closes the connection either way.
  ''' </summary>
  Public Shared Sub InsertBauphasen(pBauphasen As List(Of Bauphase))

    Dim ConnectionP As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
    Dim Guid As System.Guid
    Dim BZPGUID As String

    ConnectionP.Open()
    Try

    For Each Bauph In pBauphasen

      ' Bauphasen-Bezeichnung PrjNr
      If Bauph.Bezeichnung = String.Empty Then
        ' The passed object is changed: an empty Bezeichnung takes the project number.
        Bauph.Bezeichnung = Bauph.PrjNr
      End If

      ' Import mit BZPGUID in Tabelle Bauphasen, existierende beibehalten
      BZPGUID = String.Empty
      ' A phase that already has a BZPGUID keeps it; otherwise a new GUID is generated, which is
      ' used in the inserts but not stored back in the object.
      If String.IsNullOrEmpty(Bauph.BZPGUID) Then
        Guid = System.Guid.NewGuid
        BZPGUID = Guid.ToString
      Else
        BZPGUID = Bauph.BZPGUID
      End If

      ' Insert in Bauphasentabelle
      Dim strSQL As String = "INSERT INTO Plan_BZP_Bauphasen " +
                             "(PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, " +
                             "Beginn, VorgängerBauphase, Verzug, MitarbeiterNachkalk, Bemerkung, " +
                             "Reparatur, BZPGUID, PA_Index, KO_Index) " +
                             "VALUES " +
                             "(@PrjNr, " & Bauph.Bauphase.ToString & ", @Bezeichnung" &
                              ", " & Bauph.Dauer.ToString & ", " & Bauph.MitarbeiterAnzahl.ToString & ", " & Bauph.Aufwand.ToString &
                              ", '" & Bauph.Beginn.ToString("dd.MM.yyyy") & "', 0, 0, @MitarbeiterNachkalk, @Bemerkung, '" & Bauph.Reparatur.ToString & "', @BZPGUID, 0, 0)"
      ' Text fields go in as parameters, while the numbers, the start date as dd.MM.yyyy and the
      ' repair flag text are embedded; VorgängerBauphase, Verzug, PA_Index and KO_Index start at
      ' 0.
      Dim CommandP As SqlCommand = New SqlCommand(strSQL, ConnectionP)
      CommandP.Parameters.AddWithValue("@PrjNr", If(Bauph.PrjNr, ""))
      CommandP.Parameters.AddWithValue("@Bezeichnung", If(Bauph.Bezeichnung, ""))
      CommandP.Parameters.AddWithValue("@MitarbeiterNachkalk", If(Bauph.MitarbeiterNachkalk, ""))
      CommandP.Parameters.AddWithValue("@Bemerkung", If(Bauph.Bemerkung, ""))
      CommandP.Parameters.AddWithValue("@BZPGUID", BZPGUID)
      CommandP.ExecuteNonQuery()

      ' Projektdaten anlegen
      ' Empty entries are skipped, so an empty or missing MitarbeiterNachkalk inserts no row.
      Dim arrMitarb As String() = If(Bauph.MitarbeiterNachkalk, "").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
      ' Example: "12;;34" inserts rows for 12 and 34 only, each dated on the phase's Beginn.
      For Each strMA In arrMitarb
        Guid = System.Guid.NewGuid
        Dim NewGuid As String = Guid.ToString()
        Dim Typ As Integer = 0

        ' Each row gets its own GUID and the fixed values Dauer 3, BL and TL false, VM and NM true
        ' and Typ 0, the same values CheckNachkalkulationProjektdaten uses in its inserts.
        strSQL = "INSERT INTO Plan_Projektdaten " +
                 "(GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur) " +
                 "VALUES " +
                 "('" & NewGuid & "', @PrjNr, '" & Bauph.Beginn.ToString("dd.MM.yyyy") & "', 0, @Nummer, 3, 'FALSE', 'FALSE', 'TRUE', 'TRUE', " & Typ.ToString &
                 ", @BZPGUID, '', '" & Bauph.Reparatur.ToString & "')"
        Dim CommandD As SqlCommand = New SqlCommand(strSQL, ConnectionP)
        CommandD.Parameters.AddWithValue("@PrjNr", If(Bauph.PrjNr, ""))
        CommandD.Parameters.AddWithValue("@Nummer", strMA)
        CommandD.Parameters.AddWithValue("@BZPGUID", BZPGUID)
        CommandD.ExecuteNonQuery()
      Next

    Next

    Finally
      ConnectionP.Close()
    End Try

  End Sub

  ''' <summary>
  ''' Writes one BZP project as a fresh row with Aktiviert = True. Any row with the same number and
  ''' repair flag is deleted first, for False also rows with a NULL flag. The delete and the insert
  ''' are separate statements, so if the insert fails the earlier row stays deleted.
  ''' </summary>
  Public Shared Sub InsertNewProjekt(pstrPrjNr As String, pstrPrjBezeichnung As String, pstrPrjSuchbegriff As String, pstrKunde As String, pstrKundenNr As String, pstrLKZ As String, pstrPLZ As String, pstrTelefon As String, pbolReparatur As Boolean, Optional pintSonderfall As Integer = 0, Optional pstrBauleiterPersNr As String = "", Optional pstrNachtragSchlüssel As String = "", Optional pdblStundenImport As Double = 0, Optional pdatPrjEndeFix As Date? = Nothing, Optional pbolArbeitsauftrag As Boolean = False)

    ' Datenbankverbindung herstellen
    Dim ConnectionP As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
    ConnectionP.Open()

    ' Erst mal löschen falls schon vorhanden
    Dim strSQL As String = "DELETE FROM Plan_BZP_Projekte WHERE PrjNr=@PrjNr AND " &
                           "(Reparatur=@Reparatur" & If(pbolReparatur = False, " OR Reparatur IS NULL", "") & ")"
    Dim DataParam = New Dictionary(Of String, Object)
    DataParam("PrjNr") = pstrPrjNr
    DataParam("Reparatur") = pbolReparatur
    GlobalSettings.DataAccess.DBNonQuery("Plan_BZP", strSQL, DataParam)

    ' Projekt einfügen
    strSQL = "INSERT INTO Plan_BZP_Projekte " +
             "(PrjNr, PrjBezeichnung, Suchbegriff, Kunde, KundenNr, LKZ, PLZ, Telefon, " +
             "BauleiterPersNr, Aktiviert, Reparatur, Sonderfall, NachtragSchlüssel, StundenImport, " +
             "PrjEndeFix, Arbeitsauftrag) " +
             "VALUES " +
             "(@PrjNr, @PrjBezeichnung, @Suchbegriff, @Kunde, @KundenNr, @LKZ, @PLZ, @Telefon, " +
             "@BauleiterPersNr, 'True', '" & pbolReparatur.ToString & "', " & pintSonderfall.ToString & ", " +
             "@NachtragSchluessel, " & Math.Round(pdblStundenImport, 0).ToString & ", " + If(pdatPrjEndeFix.HasValue, "'" & pdatPrjEndeFix.Value.ToString("dd.MM.yyyy") & "'", "NULL") + ", '" & pbolArbeitsauftrag.ToString & "')"

    ' StundenImport is rounded by Math.Round's default to-even rule, e.g. 2.5 becomes 2 and 3.5
    ' becomes 4; PrjEndeFix becomes NULL when it has no value.
    Dim CommandP As SqlCommand = New SqlCommand(strSQL, ConnectionP)
    CommandP.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
    CommandP.Parameters.AddWithValue("@PrjBezeichnung", If(pstrPrjBezeichnung, ""))
    CommandP.Parameters.AddWithValue("@Suchbegriff", If(pstrPrjSuchbegriff, ""))
    CommandP.Parameters.AddWithValue("@Kunde", If(pstrKunde, ""))
    CommandP.Parameters.AddWithValue("@KundenNr", If(pstrKundenNr, ""))
    CommandP.Parameters.AddWithValue("@LKZ", If(pstrLKZ, ""))
    CommandP.Parameters.AddWithValue("@PLZ", If(pstrPLZ, ""))
    CommandP.Parameters.AddWithValue("@Telefon", If(pstrTelefon, ""))
    CommandP.Parameters.AddWithValue("@BauleiterPersNr", If(pstrBauleiterPersNr, ""))
    CommandP.Parameters.AddWithValue("@NachtragSchluessel", If(pstrNachtragSchlüssel, ""))
    CommandP.ExecuteNonQuery()

    ' Datenbankverbindung schließen
    ConnectionP.Close()

  End Sub

  ''' <summary>
  ''' Passes a VelveLor entry to InsertNewProjekt, with HName1 as Kunde and HNr as KundenNr. Quotes
  ''' are removed from description, name, search term and phone, which changes the passed object.
  ''' Country and postal code come from the construction site when BNr is set and found, otherwise
  ''' from HNKZ and HPLZ.
  ''' </summary>
  Public Shared Sub InsertProjektVelveLor(pProjekt As DataObjectProjektAuswahlVelveLor,
                                         Optional pintSonderfall As Integer = 0,
                                         Optional pstrBauleiterPersNr As String = "",
                                         Optional pstrNachtragSchlüssel As String = "",
                                         Optional pdblStundenImport As Double = 0,
                                         Optional pdatPrjEndeFix As Date? = Nothing,
                                         Optional pbolArbeitsauftrag As Boolean = False)

    pProjekt.PrjBezeichnung = RemoveSonderzeichen(pProjekt.PrjBezeichnung)
    pProjekt.HName1 = RemoveSonderzeichen(pProjekt.HName1)
    pProjekt.PrjSuchbegriff = RemoveSonderzeichen(pProjekt.PrjSuchbegriff)
    pProjekt.HTelefon = RemoveSonderzeichen(pProjekt.HTelefon)

    ' Land und PLZ ermitteln
    Dim strLand As String = pProjekt.HNKZ
    Dim strPLZ As String = pProjekt.HPLZ
    If Not String.IsNullOrEmpty(pProjekt.BNr) Then
      ' Abweichende Baustelle, Land und PLZ aus dieser Adresse verwenden
      Dim strAdress As String = PlanBZPData.GetPLZBaustelle(pProjekt.HNr, pProjekt.BNr)
      If Not String.IsNullOrEmpty(strAdress) Then
        ' Splits "Land-PLZ" at the first hyphen: for "D-12345" IndexOf gives 1, Left takes "D",
        ' and the 1-based Mid starts at 3 and returns "12345".
        strLand = Left(strAdress, strAdress.IndexOf("-"))
        strPLZ = Mid(strAdress, strAdress.IndexOf("-") + 2)
      End If
    End If

    InsertNewProjekt(pProjekt.PrjNr, pProjekt.PrjBezeichnung, pProjekt.PrjSuchbegriff, pProjekt.HName1, pProjekt.HNr, strLand, strPLZ,
                     pProjekt.HTelefon, pProjekt.Reparatur, pintSonderfall, pstrBauleiterPersNr, pstrNachtragSchlüssel,
                     pdblStundenImport, pdatPrjEndeFix, pbolArbeitsauftrag)

  End Sub

  ''' <summary>
  ''' Looks up pdatDatum in the cached GlobalData.Feiertage, which must be loaded first or
  ''' InvalidOperationException is thrown. Dates are compared with =, so time parts must match too.
  ''' On a hit the holiday name goes to prefstrFeiertag; on a miss it is left unchanged.
  ''' </summary>
  Public Shared Function IsFeiertag(pdatDatum As Date, Optional ByRef prefstrFeiertag As String = "") As Boolean

    ' Feiertage-Datensätze einlesen und Prüfung auf Datum
    If IsNothing(GlobalData.Feiertage) Then Throw New InvalidOperationException("GlobalData.Feiertage leer")
    Dim found As DataObjectFeiertag = GlobalData.Feiertage.FirstOrDefault(Function(fei As DataObjectFeiertag) fei.Datum = pdatDatum)
    If Not IsNothing(found) Then
      prefstrFeiertag = found.Bezeichnung
      Return True
    Else
      Return False
    End If

  End Function

  Public Shared Function RemoveSonderzeichen(pstrIn As String) As String
    ' Removes illegal special characters that can't be processed by SQL clients
    ' i.e. double quote " and single quote '
    ' To be called to prepare any string in order to be passed to SQL scripts

    If Not String.IsNullOrEmpty(pstrIn) Then
      ' Quotes are removed, not escaped: a'b becomes ab; Nothing and "" are returned as they came.
      pstrIn = pstrIn.Replace("""", "")
      pstrIn = pstrIn.Replace("'", "")
    End If

    Return pstrIn

  End Function

  ''' <summary>
  ''' Updates a BZP project found by its old number and old repair flag, possibly renaming it. When
  ''' the number or the flag changes, its phases and plan rows move to the new key too. A PA_Index
  ''' of 0 or more is then written to all of its phases, while the default -1 leaves them alone. All
  ''' statements share one connection and run without a transaction.
  ''' </summary>
  Public Shared Sub UpdateProjekt(pstrPrjNrAlt As String, pbolReparaturAlt As Boolean, pstrPrjNr As String, pstrPrjBezeichnung As String, pbolAktiviert As Boolean, pstrKunde As String, pstrKundenNr As String, pstrSuchbegriff As String, pstrTelefon As String, pstrBauleiterPersNr As String, pbolReparatur As Boolean, pstrLKZ As String, pstrPLZ As String, Optional pintPAIndex As Integer = -1)

    ' Datenbank-Update
    Dim strSQL As String = "UPDATE Plan_BZP_Projekte SET " +
                           "PrjNr = @PrjNr, PrjBezeichnung = @PrjBezeichnung, " +
                           "Aktiviert = '" & pbolAktiviert.ToString & "', Kunde = @Kunde, " +
                           "KundenNr = @KundenNr, Suchbegriff = @Suchbegriff, " +
                           "Telefon = @Telefon, BauleiterPersNr = @BauleiterPersNr, " +
                           "LKZ = @LKZ, PLZ = @PLZ, " +
                           "Reparatur =  '" & pbolReparatur.ToString & "'"
    strSQL = strSQL & " WHERE PrjNr = @PrjNrAlt"
    ' For an old flag of False, rows with a NULL flag match too and get the new explicit flag.
    strSQL = strSQL & " AND (Reparatur = '" & pbolReparaturAlt.ToString & "'" & If(pbolReparaturAlt = False, " OR Reparatur IS NULL", "") & ")"

    Dim ConnectionP As SqlConnection = New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
    Dim CommandP As SqlCommand = New SqlCommand(strSQL, ConnectionP)
    CommandP.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
    CommandP.Parameters.AddWithValue("@PrjBezeichnung", If(pstrPrjBezeichnung, ""))
    CommandP.Parameters.AddWithValue("@Kunde", If(pstrKunde, ""))
    CommandP.Parameters.AddWithValue("@KundenNr", If(pstrKundenNr, ""))
    CommandP.Parameters.AddWithValue("@Suchbegriff", If(pstrSuchbegriff, ""))
    CommandP.Parameters.AddWithValue("@Telefon", If(pstrTelefon, ""))
    CommandP.Parameters.AddWithValue("@BauleiterPersNr", If(pstrBauleiterPersNr, ""))
    CommandP.Parameters.AddWithValue("@LKZ", If(pstrLKZ, ""))
    CommandP.Parameters.AddWithValue("@PLZ", If(pstrPLZ, ""))
    CommandP.Parameters.AddWithValue("@PrjNrAlt", If(pstrPrjNrAlt, ""))
    ConnectionP.Open()
    CommandP.ExecuteNonQuery()

    ' Datenbank-Update in Bauphasen und Projektdaten
    If pstrPrjNr <> pstrPrjNrAlt Or pbolReparatur <> pbolReparaturAlt Then
      strSQL = "UPDATE Plan_BZP_Bauphasen SET PrjNr = @PrjNr, " +
               "Reparatur = '" & pbolReparatur.ToString & "'"
      strSQL = strSQL & " WHERE PrjNr = @PrjNrAlt"
      strSQL = strSQL & " AND (Reparatur = '" & pbolReparaturAlt.ToString & "'" & If(pbolReparaturAlt = False, " OR Reparatur IS NULL", "") & ")"
      Dim CommandPB As SqlCommand = New SqlCommand(strSQL, ConnectionP)
      CommandPB.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
      CommandPB.Parameters.AddWithValue("@PrjNrAlt", If(pstrPrjNrAlt, ""))
      CommandPB.ExecuteNonQuery()

      strSQL = "UPDATE Plan_Projektdaten SET PrjNr = @PrjNr, " +
               "Reparatur = '" & pbolReparatur.ToString & "'"
      strSQL = strSQL & " WHERE PrjNr = @PrjNrAlt"
      strSQL = strSQL & " AND (Reparatur = '" & pbolReparaturAlt.ToString & "'" & If(pbolReparaturAlt = False, " OR Reparatur IS NULL", "") & ")"
      Dim CommandPD As SqlCommand = New SqlCommand(strSQL, ConnectionP)
      CommandPD.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
      CommandPD.Parameters.AddWithValue("@PrjNrAlt", If(pstrPrjNrAlt, ""))
      CommandPD.ExecuteNonQuery()
    End If

    ' Runs after the rename and filters on the new number and flag, so it reaches the phases just
    ' moved.
    If pintPAIndex >= 0 Then
      strSQL = "UPDATE Plan_BZP_Bauphasen SET PA_Index = " & pintPAIndex.ToString & " WHERE PrjNr = @PrjNr"
      strSQL = strSQL & " AND (Reparatur = '" & pbolReparatur.ToString & "'" & If(pbolReparatur = False, " OR Reparatur IS NULL", "") & ")"
      Dim CommandPD As SqlCommand = New SqlCommand(strSQL, ConnectionP)
      CommandPD.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
      CommandPD.ExecuteNonQuery()
    End If

    ConnectionP.Close()
    ConnectionP = Nothing

  End Sub

  ''' <summary>
  ''' Sets Aktiviert for one project with all values as parameters; Reparatur = False also hits rows
  ''' with a NULL flag, and rows with the other flag stay untouched.
  ''' </summary>
  Public Shared Sub UpdateProjektAktiviert(pstrPrjNr As String, pbolReparatur As Boolean, pbolAktiviert As Boolean)

    Dim strSQL As String = "update Plan_BZP_Projekte set Aktiviert=@Aktiviert" +
                           " where PrjNr=@PrjNr and (Reparatur=@Reparatur" & If(pbolReparatur = False, " or Reparatur is null", "") & ")"
    Dim DataParam As New Dictionary(Of String, Object)
    DataParam.Add("Aktiviert", pbolAktiviert)
    DataParam.Add("PrjNr", pstrPrjNr)
    DataParam.Add("Reparatur", pbolReparatur)
    GlobalSettings.DataAccess.DBNonQuery("Plan_BZP", strSQL, DataParam)

  End Sub

  ''' <summary>
  ''' Same pattern as UpdateProjektAktiviert, for Arbeitsauftrag.
  ''' </summary>
  Public Shared Sub UpdateProjektArbeitsauftrag(pstrPrjNr As String, pbolReparatur As Boolean, pbolArbeitsauftrag As Boolean)
    Dim strSQL As String = "update Plan_BZP_Projekte set Arbeitsauftrag=@Arbeitsauftrag" +
                           " where PrjNr=@PrjNr and (Reparatur=@Reparatur" & If(pbolReparatur = False, " or Reparatur is null", "") & ")"
    Dim DataParam As New Dictionary(Of String, Object)
    DataParam.Add("Arbeitsauftrag", pbolArbeitsauftrag)
    DataParam.Add("PrjNr", pstrPrjNr)
    DataParam.Add("Reparatur", pbolReparatur)
    GlobalSettings.DataAccess.DBNonQuery("Plan_BZP", strSQL, DataParam)
  End Sub

  ''' <summary>
  ''' Same pattern for InAktivGültigAb; the nullable date goes to DataAccess as it is.
  ''' </summary>
  Public Shared Sub UpdateProjektInAktivGültigAb(pstrPrjNr As String, pbolReparatur As Boolean, pdatInAktivGültigAb As Date?)

    Dim strSQL As String = "update Plan_BZP_Projekte set InAktivGültigAb=@InAktivGültigAb" +
                           " where PrjNr=@PrjNr and (Reparatur=@Reparatur" & If(pbolReparatur = False, " or Reparatur is null", "") & ")"
    Dim DataParam As New Dictionary(Of String, Object)
    DataParam.Add("InAktivGültigAb", pdatInAktivGültigAb)
    DataParam.Add("PrjNr", pstrPrjNr)
    DataParam.Add("Reparatur", pbolReparatur)
    GlobalSettings.DataAccess.DBNonQuery("Plan_BZP", strSQL, DataParam)

  End Sub

  ''' <summary>
  ''' Same pattern for PrjEndeFix.
  ''' </summary>
  Public Shared Sub UpdateProjektPrjEndeFix(pstrPrjNr As String, pbolReparatur As Boolean, pdatPrjEndeFix As Nullable(Of Date))
    ' Gültig bis als Datum oder NULL setzen

    Dim strSQL As String = "update Plan_BZP_Projekte set PrjEndeFix=@PrjEndeFix" +
                           " where PrjNr=@PrjNr and (Reparatur=@Reparatur" & If(pbolReparatur = False, " or Reparatur is null", "") & ")"
    Dim DataParam As New Dictionary(Of String, Object)
    DataParam.Add("PrjEndeFix", pdatPrjEndeFix)
    DataParam.Add("PrjNr", pstrPrjNr)
    DataParam.Add("Reparatur", pbolReparatur)
    GlobalSettings.DataAccess.DBNonQuery("Plan_BZP", strSQL, DataParam)

  End Sub

End Class
End Namespace
