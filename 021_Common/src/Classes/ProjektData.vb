' Loads, caches and writes device-lending data from the planning database: projects and repair
' orders, active employees, devices, and the check-out and check-in records in
' Plan_GeräteVerwaltung. Four shared lists are filled lazily on first property access and reused
' by later lookups. The Geräte getter loads the devices, which also loads the check-out records,
' and then marks each device as in stock or lent out from its open records. Single-item lookups
' search a cached list first and fall back to a parameterised query. The protocol builders turn
' devices or check-out records into ProtokollEintrag rows, filter them, and enrich each with
' project, employee, device and preceding check-out.
Imports CommonPlanBZP.Classes
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports System.Data.SqlClient
Imports System.Windows

Namespace Classes
''' <summary>
''' Every member is Shared, so the four cached lists below are one set for the whole process and are
''' seen by every caller.
''' </summary>
Public Class ProjektData

  ''' <summary>
  ''' Cached device list; Nothing means not loaded yet. SetStatusGerätCheckInOut iterates this field
  ''' directly rather than the property, so it must be filled before that method runs.
  ''' </summary>
  Private Shared _Geräte As List(Of DataObjects.Gerät)
  ''' <summary>
  ''' Cached check-out records. They are filled by the GeräteVerwaltung getter or, as a side effect,
  ''' by GetDataFahrzeugeMaschinen whenever the field is still Nothing.
  ''' </summary>
  Private Shared _GeräteVerwaltung As List(Of DataObjects.GeräteVerwaltung)
  ''' <summary>
  ''' Cached active employees, sorted by Name1. GetDataMitarbeiterByNummer searches it before
  ''' querying the table.
  ''' </summary>
  Private Shared _Mitarbeiter As List(Of DataObjects.Mitarbeiter)
  ''' <summary>
  ''' Cached projects, repair orders and extra project numbers. Lookups here match on PrjNr together
  ''' with the Reparatur flag.
  ''' </summary>
  Private Shared _Projekte As List(Of DataObjects.Projekt)

  ''' <summary>
  ''' Opens a short-lived connection only to read the database name, data source, server version and
  ''' workstation id into the ByRef arguments; no query is run. There is no handler here, so a
  ''' failing Open raises to the caller.
  ''' </summary>
  Public Shared Sub GetConnectionInfos(ByRef pstrDatabase As String,
                                       ByRef pstrDataSource As String,
                                       ByRef pstrServerVersion As String,
                                       ByRef pstrWorkstation As String)

    Dim objSQLClientConnection As SqlConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
    ' ServerVersion can only be read on an open connection, so all four reads have to stay between
    ' Open and Close.
    objSQLClientConnection.Open()
    pstrDatabase = objSQLClientConnection.Database
    pstrDataSource = objSQLClientConnection.DataSource
    pstrServerVersion = objSQLClientConnection.ServerVersion
    pstrWorkstation = objSQLClientConnection.WorkstationId
    objSQLClientConnection.Close()
    objSQLClientConnection = Nothing

  End Sub

  ''' <summary>
  ''' Loads on first read and keeps the list until a caller assigns a new one. Assigning Nothing
  ''' through the setter forces a full reload, including the status pass, on the next read.
  ''' </summary>
  Public Shared Property Geräte() As List(Of DataObjects.Gerät)
    Get
      If IsNothing(_Geräte) Then
        ' False selects the ResourceTyp.Maschine index range, and the default pbolAktiv limits the
        ' list to displayed, numbered devices. This call also fills _GeräteVerwaltung when it is
        ' empty, which the status pass on the next line needs. On a load error it returns an empty
        ' list, which then stays cached.
        _Geräte = ProjektData.GetDataFahrzeugeMaschinen(False)
        ' Runs with its defaults: every device is processed and IsSelected is left as it is.
        ProjektData.SetStatusGerätCheckInOut()
      End If
      Return _Geräte
    End Get
    Set(ByVal value As List(Of DataObjects.Gerät))
      _Geräte = value
    End Set
  End Property

  ''' <summary>
  ''' Lazily loaded list of all check-out records. If loading fails, the empty list returned by
  ''' GetDataGeräteVerwaltung is cached and no second attempt happens until the setter assigns
  ''' Nothing.
  ''' </summary>
  Public Shared Property GeräteVerwaltung() As List(Of DataObjects.GeräteVerwaltung)
    Get
      If IsNothing(_GeräteVerwaltung) Then
        _GeräteVerwaltung = ProjektData.GetDataGeräteVerwaltung()
      End If
      Return _GeräteVerwaltung
    End Get
    Set(ByVal value As List(Of DataObjects.GeräteVerwaltung))
      _GeräteVerwaltung = value
    End Set
  End Property

  ''' <summary>
  ''' Lazily loaded active employees. A failed load caches an empty list, so later number lookups go
  ''' to the table each time.
  ''' </summary>
  Public Shared Property Mitarbeiter() As List(Of DataObjects.Mitarbeiter)
    Get
      If IsNothing(_Mitarbeiter) Then
        _Mitarbeiter = GetDataMitarbeiter()
      End If
      Return _Mitarbeiter
    End Get
    Set(ByVal value As List(Of DataObjects.Mitarbeiter))
      _Mitarbeiter = value
    End Set
  End Property

  ''' <summary>
  ''' Lazily loaded project list. It is used by SetStatusGerätCheckInOut and
  ''' CreateProtokolleFromAuslagerungen to turn a stored PrjNr into number and search term.
  ''' </summary>
  Public Shared Property Projekte() As List(Of DataObjects.Projekt)
    Get
      If IsNothing(_Projekte) Then
        _Projekte = GetDataProjekte()
      End If
      Return _Projekte
    End Get
    Set(ByVal value As List(Of DataObjects.Projekt))
      _Projekte = value
    End Set
  End Property

  ''' <summary>
  ''' Builds one list from three sources in a fixed order: projects, then repair orders, both ending
  ''' no earlier than two years before today, then activated extra numbers. An entry is added only
  ''' if none with the same number and Reparatur flag exists yet, so a project and a repair order
  ''' with equal numbers both appear. Any error outside the third query shows a message and returns
  ''' an empty list.
  ''' </summary>
  Public Shared Function GetDataProjekte() As List(Of DataObjects.Projekt)
    Dim objSQLConnection As SqlConnection = Nothing

    Try
      ' Projekte (lfd prüfen und nur dazufügen wenn noch nicht vorhanden)
      Dim lisResult As List(Of DataObjects.Projekt) = New List(Of DataObjects.Projekt)()
      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      objSQLConnection.Open()
      Dim objDataSet As System.Data.DataSet = New DataSet
      ' The cut-off date is today moved back two calendar years. Projects and repairs whose end
      ' date falls before it are left out of the list, and so are unknown to later lookups.
      Dim datStichtag As DateTime = DateAdd(DateInterval.Year, -2, Date.Today)

      Dim objSQLCommand As SqlCommand
      Dim objSQLAdapter As SqlDataAdapter

      ' Projekte:
      objDataSet = New DataSet()
      ' The cut-off date is passed as a parameter, so no date text format is involved in this
      ' query.
      objSQLCommand = New SqlCommand("SELECT * FROM Projek_Vormaske where PrjEDatum >=  @datStichtag", objSQLConnection)
      objSQLCommand.Parameters.AddWithValue("@datStichtag", datStichtag)
      objSQLAdapter = New SqlDataAdapter()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)

      ' A running position across all three loops, so repair orders and extra numbers continue the
      ' numbering after the projects; the first entry gets 1.
      Dim intIndex As Integer = 0
      Dim strDisplay As String
      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        ' Compares only against non-repair entries, so this filters duplicate project rows from
        ' this query without blocking a repair order with the same number.
        If IsNothing(lisResult.Find(Function(p) p.PrjNr = objDataRow("PrjNr").ToString And Not p.Reparatur)) Then
          ' Display is the number, followed by a line break and the search term when one exists.
          ' For example, number 1234 with search term ABC gives "1234" CRLF "ABC"; with a DBNull
          ' search term, just "1234".
          strDisplay = objDataRow("PrjNr").ToString & IIf(Not IsDBNull(objDataRow("PrjSuchbegriff")), vbCrLf & objDataRow("PrjSuchbegriff").ToString, String.Empty).ToString
          intIndex += 1
          lisResult.Add(New DataObjects.Projekt With {
                        .PrjNr = objDataRow("PrjNr").ToString,
                        .Reparatur = False,
                        .Suchbegriff = IIf(IsDBNull(objDataRow("PrjSuchbegriff")), String.Empty, objDataRow("PrjSuchbegriff")).ToString,
                        .Display = strDisplay,
                        .Index = intIndex,
                        .ListIndexProjekt = -1})
        End If
      Next

      ' Reparaturen
      objDataSet = New DataSet()
      objSQLCommand = New SqlCommand("SELECT * FROM Repara_Vormaske where RepEDatum >= @datStichtag", objSQLConnection)
      objSQLCommand.Parameters.AddWithValue("@datStichtag", datStichtag)
      objSQLAdapter = New SqlDataAdapter()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)

      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        ' Repair orders are compared only against entries already marked as repairs, the mirror
        ' image of the project loop.
        If IsNothing(lisResult.Find(Function(p) p.PrjNr = objDataRow("RepNr").ToString And p.Reparatur)) Then
          strDisplay = objDataRow("RepNr").ToString & IIf(Not IsDBNull(objDataRow("RepSuchbegriff")), vbCrLf & objDataRow("RepSuchbegriff").ToString, String.Empty).ToString
          intIndex += 1
          lisResult.Add(New DataObjects.Projekt With {
                        .PrjNr = objDataRow("RepNr").ToString,
                        .Reparatur = True,
                        .Suchbegriff = IIf(IsDBNull(objDataRow("RepSuchbegriff")), String.Empty, objDataRow("RepSuchbegriff")).ToString,
                        .Display = strDisplay,
                        .Index = intIndex,
                        .ListIndexProjekt = -1})
        End If
      Next

      ' Geräte von Fremdfirmen besitzen eigene Projektnummern die sogenannten "Bezugsquellen"
      '  - sie müssen also auch in die Liste aufgenommen werden da sie vieleicht nur "kurz" verliehen werden
      objDataSet = New DataSet()
      ' Extra numbers for devices from outside sources, as the comment above explains. Only rows
      ' with Aktiviert set are read.
      objSQLCommand = New SqlCommand("SELECT * FROM Plan_BZP_Projekte WHERE Aktiviert = 'TRUE'", objSQLConnection)
      objSQLAdapter = New SqlDataAdapter()
      objSQLAdapter.SelectCommand = objSQLCommand

      ' Inner handler: if this table or one of its columns cannot be read, the error is swallowed
      ' and the projects and repairs gathered so far are still returned.
      Try
        objSQLAdapter.Fill(objDataSet)
        For Each objDataRow As DataRow In objDataSet.Tables(0).Rows

          Dim blnReparatur As Boolean = False
          ' A DBNull Reparatur counts as a project, not a repair order.
          If Not IsDBNull(objDataRow("Reparatur")) Then
            blnReparatur = objDataRow("Reparatur")
          End If

          ' Duplicate test on number and the row's own flag, so an extra number that repeats an
          ' existing project or repair of the same kind is skipped.
          If IsNothing(lisResult.Find(Function(p) p.PrjNr = objDataRow("PrjNr").ToString And p.Reparatur = blnReparatur)) Then
            strDisplay = objDataRow("PrjNr").ToString & IIf(Not IsDBNull(objDataRow("Suchbegriff")), vbCrLf & objDataRow("Suchbegriff").ToString, String.Empty).ToString
            intIndex += 1
            lisResult.Add(New DataObjects.Projekt With {
                          .PrjNr = objDataRow("PrjNr").ToString,
                          .Reparatur = IIf(IsDBNull(objDataRow("Reparatur")), False, objDataRow("Reparatur")),
                          .Suchbegriff = IIf(IsDBNull(objDataRow("Suchbegriff")), String.Empty, objDataRow("Suchbegriff")).ToString,
                          .Display = strDisplay,
                          .Index = intIndex,
                          .ListIndexProjekt = -1})
          End If

        Next
      Catch ex As Exception

      End Try
      objSQLConnection.Close()
      objSQLConnection = Nothing

      Return lisResult
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.Projekt)()
    Finally
      ' Closes the connection when an exception left it open. The normal path has already closed
      ' it and set the variable to Nothing, so this does nothing there.
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Loads employees marked active, sorted by Name1, and removes those who have already left. The
  ''' rest are numbered from 1 in name order. Errors show a message and return an empty list.
  ''' </summary>
  Public Shared Function GetDataMitarbeiter() As List(Of DataObjects.Mitarbeiter)
    Try
      ' Mitarbeiter
      Dim lisResult As List(Of DataObjects.Mitarbeiter) = New List(Of DataObjects.Mitarbeiter)
      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      Dim strSQLSelect As String = "SELECT * FROM SMitarb_Stammdaten WHERE Aktiv = 'TRUE' ORDER BY Name1"

      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)
      objSQLConnection.Close()
      objSQLConnection = Nothing

      Dim intIndex As Integer = 0
      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        Dim blnNichtAusgetreten As Boolean = True
        ' Uns interessieren nur Mitarbeiter, die noch nicht ausgetreten sind, auch nicht in Zukunft
        If Not IsDBNull(objDataRow("DatumAustritt")) AndAlso CDate(objDataRow("DatumAustritt")) < Date.Today Then
          blnNichtAusgetreten = False
        End If
        If blnNichtAusgetreten Then
          intIndex += 1
          Dim objMitarbeiter As New DataObjects.Mitarbeiter
          ' Sets Nummer, Name1 and the combined Display text.
          InitDataObjectByDataRow(objMitarbeiter, objDataRow)
          objMitarbeiter.Index = intIndex
          lisResult.Add(objMitarbeiter)
        End If
      Next
      lisResult.Find(Function(p) p.Nummer = "0010")
      Return lisResult
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.Mitarbeiter)()
    End Try
  End Function

  ''' <summary>
  ''' Two-step lookup. The cached Mitarbeiter list is searched first, which loads it on first use;
  ''' otherwise the table is queried by number, which also finds inactive or departed employees. No
  ''' match gives Nothing with an empty prefstrErrMsg. An exception gives Nothing with the message
  ''' set, so callers tell the two cases apart by the message.
  ''' </summary>
  Public Shared Function GetDataMitarbeiterByNummer(ByVal pstrNummer As String, ByRef prefstrErrMsg As String) As DataObjects.Mitarbeiter

    Dim datMitarbeiter As DataObjects.Mitarbeiter
    prefstrErrMsg = String.Empty

    Try

      ' Lesen aus lokaler Collection
      datMitarbeiter = Mitarbeiter.Find(Function(m) m.Nummer = pstrNummer)

      ' Lesen aus DB
      If Not IsNothing(datMitarbeiter) Then
        Return datMitarbeiter

      Else
        ' Select vorbereiten
        Dim strSelect As String = "SELECT * FROM SMitarb_Stammdaten WHERE Nummer=@Nummer"

        Dim colParameters As New Generic.Dictionary(Of String, Object)
        colParameters.Add("Nummer", pstrNummer)

        ' The number goes in as a named parameter through DataAccess.DBSelectDS, not into the
        ' statement text.
        Dim objDataSet As System.Data.DataSet = ApplicationWinControl.DataAccess.DBSelectDS("SMitarb", strSelect, colParameters)
        If objDataSet.Tables(0).Rows.Count > 0 Then
          datMitarbeiter = New DataObjects.Mitarbeiter
          ' Only the first returned row is used if the number occurs more than once.
          InitDataObjectByDataRow(datMitarbeiter, objDataSet.Tables(0).Rows(0))
        End If

        Return datMitarbeiter

      End If

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Reads devices whose FM_Index lies in the index range of the chosen type: True selects
  ''' ResourceTyp.Fahrzeug and False selects ResourceTyp.Maschine. With pbolAktiv, only displayed
  ''' rows with a positive Nummer come back. Results are ordered by Nummer and every device starts
  ''' as in stock. The check-out cache is also ensured.
  ''' </summary>
  Public Shared Function GetDataFahrzeugeMaschinen(ByVal pbolFahrzeuge As Boolean, Optional pbolAktiv As Boolean = True) As List(Of DataObjects.Gerät)
    Try
      ' Fahrzeuge / Maschinen
      Dim lisResult As List(Of DataObjects.Gerät) = New List(Of DataObjects.Gerät)
      ' Min and max form an inclusive range. For example, bounds 100 and 199 take both 100 and
      ' 199.
      Dim intFMIndexMin As Integer = PlanBZPData.GetMinFMIndex(IIf(pbolFahrzeuge, ResourceTyp.Fahrzeug, ResourceTyp.Maschine))
      Dim intFMIndexMax As Integer = PlanBZPData.GetMaxFMIndex(IIf(pbolFahrzeuge, ResourceTyp.Fahrzeug, ResourceTyp.Maschine))

      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)

      Dim strSQLSelect As String = "SELECT * FROM Plan_Fahrzeuge_Maschinen WHERE "
      strSQLSelect &= "(FM_Index >= " & intFMIndexMin.ToString() & " AND FM_Index <= " & intFMIndexMax.ToString & ")"
      If pbolAktiv Then
        ' Nummer > 0 leaves out devices that have no running number yet;
        ' CheckDataFahrzeugeMaschinenNummer assigns those.
        strSQLSelect &= " AND (Anzeigen = 'TRUE') AND (Nummer > 0)"
      End If
      strSQLSelect &= " ORDER BY Nummer"
      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)
      objSQLConnection.Close()
      objSQLConnection = Nothing


      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        ' Lesen 
        Dim datGerät As New DataObjects.Gerät With {.Lager = True}
        InitDataObjectByDataRow(datGerät, objDataRow)
        lisResult.Add(datGerät)
      Next objDataRow

      ' GeräteVerwaltung ggf. nachladen
      If IsNothing(_GeräteVerwaltung) Then
        ' Loaded here so that SetStatusGerätCheckInOut, which reads the field rather than the
        ' property, finds the records when the Geräte getter calls it right after this method.
        _GeräteVerwaltung = GetDataGeräteVerwaltung()
      End If

      Return lisResult
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.Gerät)()
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as the employee lookup. The cached Geräte list is searched first, but it holds
  ''' only displayed, numbered machines, so other devices come from a direct read by FM_Index. A
  ''' device read directly starts as in stock and carries no check-out state. An exception returns
  ''' Nothing with prefstrErrMsg set.
  ''' </summary>
  Public Shared Function GetDataFahrzeugeMaschinenByFM_Index(ByVal pintFM_Index As Integer, ByRef prefstrErrMsg As String) As DataObjects.Gerät

    Dim datGerät As DataObjects.Gerät
    prefstrErrMsg = String.Empty

    Try

      ' Lesen aus lokaler Collection
      datGerät = Geräte.Find(Function(g) g.FM_Index = pintFM_Index)

      ' Lesen aus DB
      If Not IsNothing(datGerät) Then
        Return datGerät

      Else
        ' Select vorbereiten
        Dim strSelect As String = "SELECT * FROM Plan_Fahrzeuge_Maschinen WHERE FM_Index=@FM_Index"

        Dim colParameters As New Generic.Dictionary(Of String, Object)
        colParameters.Add("FM_Index", pintFM_Index)

        Dim objDataSet As System.Data.DataSet = ApplicationWinControl.DataAccess.DBSelectDS("Plan", strSelect, colParameters)
        If objDataSet.Tables(0).Rows.Count > 0 Then
          datGerät = New DataObjects.Gerät With {.Lager = True}
          InitDataObjectByDataRow(datGerät, objDataSet.Tables(0).Rows(0))
        End If

        Return datGerät

      End If

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Gives each displayed machine without a running number (NULL or 0) the next free Nummer.
  ''' Numbering counts up from the highest Nummer already in the machine index range, one per
  ''' device, in the order the rows were returned. For example, with a maximum of 57 and two
  ''' unnumbered machines, they get 58 and 59.
  ''' </summary>
  Public Shared Sub CheckDataFahrzeugeMaschinenNummer()
    Dim objSQLConnection As SqlConnection = Nothing

    Try
      Dim objDataSet As DataSet = New DataSet
      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)

      ' Reserverat (interne Laufnummer)
      Dim strSQLSelect As String = "SELECT * FROM Plan_Fahrzeuge_Maschinen WHERE " &
                                   "(FM_Index >= " & PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine).ToString & " AND FM_Index <= " & PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine).ToString & ") AND " &
                                     "(Nummer IS NULL or Nummer = 0) AND (Anzeigen = 'TRUE')"
      Dim objSQLCommand As SqlCommand = New SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As SqlDataAdapter = New SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)

      If objDataSet.Tables(0).Rows.Count > 0 Then
        Dim lisLaufnummerFMIndex As List(Of Integer) = New List(Of Integer)
        For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
          ' The indices are copied out first, because the DataSet variable is replaced by the MAX
          ' query below.
          lisLaufnummerFMIndex.Add(objDataRow("FM_Index"))
        Next objDataRow

        ' Letzte Laufnummer ermitteln:
        strSQLSelect = "SELECT MAX(Nummer) as NummerMax FROM Plan_Fahrzeuge_Maschinen WHERE " &
                       "(FM_Index >= " & PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine).ToString & " AND FM_Index <= " & PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine).ToString & ") "

        Dim objSQLReservCommand As SqlCommand = New SqlCommand(strSQLSelect, objSQLConnection)
        objDataSet = New DataSet
        Dim objSQLReservAdapter As SqlDataAdapter = New SqlDataAdapter With {.SelectCommand = objSQLReservCommand}

        objSQLReservAdapter.Fill(objDataSet)
        Dim lngMaxNummer As Long = 0
        ' MAX over no rows, or over only NULLs, yields DBNull. The counter then stays 0, so the
        ' first machine gets 1.
        If objDataSet.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(objDataSet.Tables(0).Rows(0)("NummerMax")) Then
          lngMaxNummer = objDataSet.Tables(0).Rows(0)("NummerMax")
        End If

        ' Nun updaten wir die Laufnummer
        For Each intFM_Index As Integer In lisLaufnummerFMIndex
          lngMaxNummer += 1
          Dim strSQLUpdate As String = "UPDATE Plan_Fahrzeuge_Maschinen SET Nummer = " & lngMaxNummer.ToString & " WHERE FM_Index = " & intFM_Index.ToString
          Dim objSQLUpdateCommand As SqlCommand = New SqlCommand(strSQLUpdate, objSQLConnection)
          objSQLUpdateCommand.ExecuteNonQuery()
        Next


      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Recomputes the display state of cached devices from the cached check-out records. Each
  ''' processed device is reset to in stock; any record for its FM_Index that has started and has no
  ''' CheckIn then marks it lent out, with employee, project and dates. A pintFM_Index of 0
  ''' processes every device, and a positive value processes only the match.
  ''' </summary>
  Public Shared Sub SetStatusGerätCheckInOut(Optional ByVal pintFM_Index As Integer = 0, Optional ByVal pbolResetIsSelected As Boolean = False)

    Try
      ' Employees found during this call are kept here and reused for later records with the same
      ' number, instead of going through GetDataMitarbeiterByNummer again.
      Dim lisMitarbeiter As List(Of DataObjects.Mitarbeiter) = New List(Of DataObjects.Mitarbeiter)

      ' Reads the _Geräte and _GeräteVerwaltung fields directly instead of the lazy properties,
      ' so both lists must already be loaded before this runs.
      For Each datGerät As DataObjects.Gerät In _Geräte
        Dim blnProcess As Boolean = True
        ' Zero or a negative value leaves blnProcess True for every device.
        If pintFM_Index > 0 Then
          If datGerät.FM_Index <> pintFM_Index Then
            blnProcess = False
          End If
        End If
        If blnProcess Then
          If pbolResetIsSelected Then
            datGerät.IsSelected = False
          End If
          ' The reset comes before matching, so a device whose last record has been closed returns
          ' to its in-stock text, image and empty fields.
          datGerät.Lager = True
          datGerät.BtnText = "Auslagern"
          datGerät.ImageInOut = "/Geräteverwaltung;Component/Images/Auslagern_32.png"
          datGerät.Mitarbeiter = String.Empty
          datGerät.MitarbNr = String.Empty
          datGerät.Ausgabe = String.Empty
          datGerät.AusgabeDatum = Nothing
          datGerät.RückgabeDatum = Nothing
          datGerät.EinAuslagerungsNotizen = String.Empty
          datGerät.PrjNrSB = String.Empty

          Dim lisGeräteVerwaltung As List(Of DataObjects.GeräteVerwaltung)
          lisGeräteVerwaltung = _GeräteVerwaltung.FindAll(Function(m) m.FM_Index = datGerät.FM_Index)
          If lisGeräteVerwaltung.Count > 0 Then
            For Each objGeräteVerwaltung As DataObjects.GeräteVerwaltung In lisGeräteVerwaltung
              ' A record is open when CheckOut lies before now and CheckIn is empty; a CheckOut in
              ' the future leaves the device in stock. A missing CheckOut makes the comparison not
              ' true, so that record is ignored. If a device has several open records, the last in
              ' list order wins, because each overwrites the fields.
              If (objGeräteVerwaltung.CheckOut < DateTime.Now) AndAlso (objGeräteVerwaltung.CheckIn Is Nothing) Then
                ' Erledigt?
                Dim strName As String = String.Empty
                Dim strNummer As String = String.Empty
                Dim strPrjNr As String = String.Empty
                Dim strSuchbegriff As String = String.Empty
                ' Mitarbeiterdaten ermitteln
                If Not IsNothing(objGeräteVerwaltung.Nummer) Then
                  Dim objMitarbeiter As DataObjects.Mitarbeiter = lisMitarbeiter.Find(Function(m) m.Nummer = objGeräteVerwaltung.Nummer)
                  If IsNothing(objMitarbeiter) Then
                    Dim strErrMsg As String = ""
                    ' A lookup error shows a message and leaves the whole method, so devices later
                    ' in the list keep their previous state while the current one stays reset.
                    objMitarbeiter = GetDataMitarbeiterByNummer(objGeräteVerwaltung.Nummer, strErrMsg)
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                      Dim strMessage = "Fehler beim Einlesen der Mitarbeiter-Daten" & vbCrLf &
                                       "Mitarbeiter-Nummer: " & objGeräteVerwaltung.Nummer
                      CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", strMessage & vbCrLf & vbCrLf & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                      Exit Sub
                    Else
                      If Not IsNothing(objMitarbeiter) Then
                        lisMitarbeiter.Add(objMitarbeiter)
                      End If
                    End If
                  End If

                  If Not IsNothing(objMitarbeiter) Then
                    strName = objMitarbeiter.Name1
                    strNummer = objMitarbeiter.Nummer
                  End If
                End If

                If Not IsNothing(objGeräteVerwaltung.PrjNr) Then
                  ' The project is matched on number and Reparatur flag through the Projekte
                  ' property, which loads the list on first use.
                  Dim datProjekt As DataObjects.Projekt = Projekte.Find(Function(p) p.PrjNr = objGeräteVerwaltung.PrjNr And p.Reparatur = objGeräteVerwaltung.Reparatur)
                  If Not IsNothing(datProjekt) Then
                    strPrjNr = datProjekt.PrjNr
                    strSuchbegriff = datProjekt.Suchbegriff
                  End If
                End If

                With datGerät
                  .Lager = False
                  .BtnText = "Einlagern"
                  .ImageInOut = "/Geräteverwaltung;Component/Images/Einlagern_32.png"
                  .Mitarbeiter = strName
                  .MitarbNr = strNummer
                  ' Shown as date and time, for example "dd.MM.yyyy (HH:mm)". CheckOut has a value
                  ' here, because the open-record test fails for a missing CheckOut.
                  .Ausgabe = objGeräteVerwaltung.CheckOut.Value.ToString("dd.MM.yyyy") & " (" & objGeräteVerwaltung.CheckOut.Value.ToString("HH:mm") & ")"
                  .AusgabeDatum = objGeräteVerwaltung.CheckOut
                  .RückgabeDatum = objGeräteVerwaltung.CheckIn
                  .EinAuslagerungsNotizen = objGeräteVerwaltung.Notizen
                  ' Stays empty when the record's number is not in Projekte, for example a project
                  ' that ended more than two years ago, even though the record itself names a
                  ' number.
                  .PrjNr = strPrjNr
                  .Reparatur = objGeräteVerwaltung.Reparatur
                  ' PrjNrSB is the number plus, on a new line, the search term when there is one,
                  ' matching the Display format of the project list.
                  .PrjNrSB = strPrjNr
                  If Not String.IsNullOrEmpty(strSuchbegriff) Then
                    .PrjNrSB &= vbCrLf & strSuchbegriff
                  End If
                End With

              End If
            Next objGeräteVerwaltung

          End If

        End If

      Next datGerät

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Display combines name and number; for example, Name1 "ABC" and Nummer "0042" give "ABC
  ''' (0042)".
  ''' </summary>
  Private Shared Sub InitDataObjectByDataRow(pDataObject As DataObjects.Mitarbeiter, pDataRow As DataRow)
    With pDataObject
      .Nummer = DataAccess.CStr(pDataRow("Nummer"))
      .Name1 = DataAccess.CStr(pDataRow("Name1"))
      .Display = .Name1 & " (" & .Nummer & ")"
    End With
  End Sub

  ''' <summary>
  ''' Maps one check-out record. CheckOut, CheckIn and Alarm are read through DataAccess.CDate, and
  ''' the status and filter code treat a CheckIn of Nothing as still lent out.
  ''' </summary>
  Private Shared Sub InitDataObjectByDataRow(pDataObject As DataObjects.GeräteVerwaltung, pDataRow As DataRow)
    With pDataObject
      .GUID = DataAccess.CStr(pDataRow("GUID"))
      .FM_Index = DataAccess.CInt(pDataRow("FM_Index"))
      .Nummer = DataAccess.CStr(pDataRow("Nummer"))
      .CheckOut = DataAccess.CDate(pDataRow("CheckOut"))
      .CheckIn = DataAccess.CDate(pDataRow("CheckIn"))
      .PrjNr = DataAccess.CStr(pDataRow("PrjNr"))
      .Reparatur = DataAccess.CBool(pDataRow("Reparatur"))
      .Notizen = DataAccess.CStr(pDataRow("Notizen"))
      .Sperre = DataAccess.CBool(pDataRow("Sperre"))
      .Alarm = DataAccess.CDate(pDataRow("Alarm"))
      .Auftrag = DataAccess.CStr(pDataRow("Auftrag"))
      ' A row without GUID gets a freshly generated one, so the object always carries an
      ' identifier, though it then matches no stored row.
      If String.IsNullOrEmpty(.GUID) Then .GUID = System.Guid.NewGuid().ToString()
    End With
  End Sub

  ''' <summary>
  ''' Maps a device row and starts the button text at check-out. Missing purchase or warranty dates
  ''' fall back to a fixed default date through If(x, default). NummerBezeichnung is number plus
  ''' name; for example, Nummer 12 and Bezeichnung "ABC" give "12 (ABC)".
  ''' </summary>
  Private Shared Sub InitDataObjectByDataRow(pDataObject As DataObjects.Gerät, pDataRow As DataRow)
    With pDataObject
      .FM_Index = DataAccess.CInt(pDataRow("FM_Index"))
      .Bezeichnung = DataAccess.CStr(pDataRow("BEZEICHNUNG"))
      .TomTomID = DataAccess.CStr(pDataRow("TomTomID"))
      .BtnText = "Auslagern"
      .Defekt = DataAccess.CBool(pDataRow("Defekt"))
      .Notizen = DataAccess.CStr(pDataRow("Notizen"))
      .Nummer = DataAccess.CInt(pDataRow("Nummer"))
      .Anschaffungsdatum = If(DataAccess.CDate(pDataRow("Anschaffungsdatum")), New DateTime(2000, 1, 1))
      .SerienNr = DataAccess.CStr(pDataRow("SerienNr"))
      .BezugsQuelle = DataAccess.CStr(pDataRow("BezugsQuelle"))
      .GarantieEnde = If(DataAccess.CDate(pDataRow("GarantieEnde")), New DateTime(2000, 1, 1))
      .Zubehör = DataAccess.CStr(pDataRow("Zubehör"))
      .BildPfad = DataAccess.CStr(pDataRow("Bildpfad"))
      ' The stored path is passed through PathHelper.ChangeDrive with the application's server
      ' path, so the existence check below tests the adjusted path.
      .BildPfad = PathHelper.ChangeDrive(.BildPfad, False, ApplicationWinControl.VelvelorPathServer)
      ' File.Exists is False for an empty or missing path, so devices without a picture also get
      ' the placeholder image next to the executable.
      If Not System.IO.File.Exists(.BildPfad) Then
        .BildPfad = ApplicationWinControl.EXEPath & "\BilderGeräte\NoImage.jpg"
      End If
      .NummerBezeichnung = .Nummer.ToString() & " (" & .Bezeichnung & ")"
    End With
  End Sub

  ''' <summary>
  ''' Reads every row of the check-out table ordered by FM_Index, with no date limit, and maps each
  ''' one. On error it shows the message and returns an empty list, which the lazy property then
  ''' caches.
  ''' </summary>
  Public Shared Function GetDataGeräteVerwaltung() As List(Of DataObjects.GeräteVerwaltung)

    Try
      Dim datStichtag As DateTime = DateAdd(DateInterval.Month, -36, DateTime.Today)

      ' Unsere Liste, die wir füllen wollen:
      Dim lisResult As List(Of DataObjects.GeräteVerwaltung) = New List(Of DataObjects.GeräteVerwaltung)

      ' VDatei einlesen
      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      Dim strSQLSelect As String = "SELECT * FROM Plan_GeräteVerwaltung " &
                                   "ORDER BY FM_Index"

      ' Select
      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)

      objSQLConnection.Close()
      objSQLConnection = Nothing

      ' Lesen
      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        ' Lesen 
        Dim datGerätVerwaltung As New DataObjects.GeräteVerwaltung
        InitDataObjectByDataRow(datGerätVerwaltung, objDataRow)
        lisResult.Add(datGerätVerwaltung)
      Next objDataRow

      Return lisResult
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.GeräteVerwaltung)()
    End Try

  End Function

  ''' <summary>
  ''' Finds the record of the same device whose CheckOut lies closest before the given one's
  ''' CheckOut, by sorting descending and taking the first row. There is none for the first
  ''' check-out of a device, which returns Nothing with an empty message. An exception returns
  ''' Nothing with prefstrErrMsg set.
  ''' </summary>
  Public Shared Function GetDataGeräteVerwaltungVorherigeGeräteAuslagerung(ByVal pAktuelleGeräteAuslagerung As DataObjects.GeräteVerwaltung, ByRef prefstrErrMsg As String) As DataObjects.GeräteVerwaltung

    prefstrErrMsg = String.Empty

    Try
      ' Select vorbereiten
      Dim strSelect As String = "SELECT * FROM Plan_Geräteverwaltung WHERE CheckOut < @CheckOut AND FM_Index = @FM_Index" &
                                                                 " ORDER BY CheckOut DESC"

      Dim colParameters As New Generic.Dictionary(Of String, Object)
      colParameters.Add("CheckOut", pAktuelleGeräteAuslagerung.CheckOut)
      colParameters.Add("FM_Index", pAktuelleGeräteAuslagerung.FM_Index)

      Dim datVorherigeGeräteAuslagerung As DataObjects.GeräteVerwaltung = Nothing
      Dim objDataSet As System.Data.DataSet = ApplicationWinControl.DataAccess.DBSelectDS("Plan", strSelect, colParameters)

      If objDataSet.Tables(0).Rows.Count > 0 Then
        datVorherigeGeräteAuslagerung = New DataObjects.GeräteVerwaltung
        InitDataObjectByDataRow(datVorherigeGeräteAuslagerung, objDataSet.Tables(0).Rows(0))
      End If

      Return datVorherigeGeräteAuslagerung

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Turns check-out records into protocol entries in input order. Each entry gets its project,
  ''' employee, device, previous record and previous employee, with empty objects in place of
  ''' anything not found, so none of these fields is Nothing. The first lookup error stops the loop
  ''' and returns the entries built so far with prefstrErrMsg set. An exception returns an empty
  ''' list.
  ''' </summary>
  Public Shared Function CreateProtokolleFromAuslagerungen(ByVal plisAuslagerungen As List(Of DataObjects.GeräteVerwaltung), ByRef prefstrErrMsg As String) As List(Of DataObjects.ProtokollEintrag)
    Dim datMitarbeiter As DataObjects.Mitarbeiter
    Dim datGerät As DataObjects.Gerät
    Dim datVorherigeGeräteAuslagerung As DataObjects.GeräteVerwaltung
    prefstrErrMsg = String.Empty

    Try

      ' One error slot shared by every lookup in the loop. Each lookup method clears its ByRef
      ' message first, so a message from an earlier call cannot cause an abort.
      Dim strErrMsg As String = ""
      ' Per-call caches for employees and devices. They avoid a repeated lookup when many records
      ' share a number or FM_Index.
      Dim lisMitarbeiter As List(Of DataObjects.Mitarbeiter) = New List(Of DataObjects.Mitarbeiter)

      Dim lisGeräte As List(Of DataObjects.Gerät) = New List(Of DataObjects.Gerät)

      Dim lisResult As List(Of DataObjects.ProtokollEintrag) = New List(Of DataObjects.ProtokollEintrag)

      ' Durchlaufen der Auslagerungen...

      For Each objAuslagerung As DataObjects.GeräteVerwaltung In plisAuslagerungen
        ' The entry refers to the caller's record object itself; no copy is made.
        Dim objProtokollEintrag As DataObjects.ProtokollEintrag = New DataObjects.ProtokollEintrag With {.Auslagerung = objAuslagerung}

        ' Projekt ermitteln
        If Not String.IsNullOrEmpty(objProtokollEintrag.Auslagerung.PrjNr) Then
          ' Projects and repair orders can share a number, so the Reparatur flag is matched too. A
          ' record whose flag matches none (ScanList books with False) is matched by number alone.
          Dim objProjekt As DataObjects.Projekt = If(Projekte.Find(Function(p) p.PrjNr = objProtokollEintrag.Auslagerung.PrjNr And p.Reparatur = objProtokollEintrag.Auslagerung.Reparatur),
                                                     Projekte.Find(Function(p) p.PrjNr = objProtokollEintrag.Auslagerung.PrjNr))
          If Not IsNothing(objProjekt) Then
            objProtokollEintrag.Projekt = objProjekt
          Else
            ' A number not found in Projekte, or no number at all, yields an empty Projekt so
            ' consumers can read its fields without a null check.
            objProtokollEintrag.Projekt = New DataObjects.Projekt()
          End If
        Else
          objProtokollEintrag.Projekt = New DataObjects.Projekt()
        End If

        ' Mitarbeiter ermitteln
        datMitarbeiter = lisMitarbeiter.Find(Function(m) m.Nummer = objProtokollEintrag.Auslagerung.Nummer)
        If IsNothing(datMitarbeiter) Then
          ' Goes through the cached Mitarbeiter list and then the table, so employees who have
          ' left still resolve by number.
          datMitarbeiter = GetDataMitarbeiterByNummer(objProtokollEintrag.Auslagerung.Nummer, strErrMsg)
          If Not String.IsNullOrEmpty(strErrMsg) Then
            Dim strMessage = "Fehler beim Einlesen der Mitarbeiter-Daten" & vbCrLf &
                             "Mitarbeiter-Nummer: " & objProtokollEintrag.Auslagerung.Nummer
            prefstrErrMsg = strMessage & vbCrLf & vbCrLf & strErrMsg
            ' Returns the partial list. The caller sees which employee number failed from the
            ' message.
            Return lisResult
          Else
            If Not IsNothing(datMitarbeiter) Then
              lisMitarbeiter.Add(datMitarbeiter)
            End If
          End If
        End If
        objProtokollEintrag.Mitarb = If(IsNothing(datMitarbeiter), New DataObjects.Mitarbeiter(), datMitarbeiter)

        ' Gerät ermitteln (hier suchen wir ausschließlich über den Index und nicht nach Nummer, weil X verschiedene Geräte die gleich Nummer haben können)
        datGerät = lisGeräte.Find(Function(g) g.FM_Index = objProtokollEintrag.Auslagerung.FM_Index)
        If IsNothing(datGerät) Then
          ' This searches the Geräte property first, so the first call may load all machines and
          ' run the check-out status pass.
          datGerät = GetDataFahrzeugeMaschinenByFM_Index(objProtokollEintrag.Auslagerung.FM_Index, strErrMsg)
          If Not String.IsNullOrEmpty(strErrMsg) Then
            Dim strMessage = "Fehler beim Einlesen der Geräte-Daten" & vbCrLf &
                             "FM_Index: " & objProtokollEintrag.Auslagerung.FM_Index.ToString()
            prefstrErrMsg = strMessage & vbCrLf & vbCrLf & strErrMsg
            Return lisResult
          Else
            If Not IsNothing(datGerät) Then
              lisGeräte.Add(datGerät)
            End If
          End If
        End If
        objProtokollEintrag.Gerät = If(IsNothing(datGerät), New DataObjects.Gerät(), datGerät)

        ' Vorherige Auslagerung ermitteln (mit dem Rückgabedatum kann man den Protokoll-Zeitraum eingrenzen)
        datVorherigeGeräteAuslagerung = ProjektData.GetDataGeräteVerwaltungVorherigeGeräteAuslagerung(objProtokollEintrag.Auslagerung, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then
          Dim strMessage = "Fehler beim Ermitteln der vorherigen Geräte-Auslagerung" & vbCrLf &
                           "Plan_Geräteverwaltung.GUID: " & objProtokollEintrag.Auslagerung.GUID
          prefstrErrMsg = strMessage & vbCrLf & vbCrLf & strErrMsg
          Return lisResult
        Else
          objProtokollEintrag.AuslagerungVorher = If(IsNothing(datVorherigeGeräteAuslagerung), New DataObjects.GeräteVerwaltung(), datVorherigeGeräteAuslagerung)
        End If

        ' Wenn wir ein vorherige Geräte-Auslagerung haben, dann wollen wir einen anderen Mitarbeiter als denjenigen, der aktuell hier abgespeichert ist - warum so
        ' kompliziert? Sollten Rückgabedatum und abgabedatum übereinstimmen, dann kann es passieren, dass dieselbe Veranstaltung sowohl mit dem "alten" als auch mit 
        ' dem "neuen" Mitarbeiter angezeigt wird. Also gibt hier erst ab Datum der nächsten Veranstaltungs-Ausgabe der Mitarbeiter.

        If Not IsNothing(datVorherigeGeräteAuslagerung) Then
          ' The previous employee uses the same per-call cache as the current one, so a person
          ' appearing in both roles is loaded once.
          Dim datMitarbeiterVorher As DataObjects.Mitarbeiter = lisMitarbeiter.Find(Function(m) m.Nummer = datVorherigeGeräteAuslagerung.Nummer)
          If IsNothing(datMitarbeiterVorher) Then
            datMitarbeiterVorher = GetDataMitarbeiterByNummer(datVorherigeGeräteAuslagerung.Nummer, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
              Dim strMessage = "Fehler beim Einlesen der Mitarbeiter-Daten" & vbCrLf &
                               "Mitarbeiter-Nummer: " & datVorherigeGeräteAuslagerung.Nummer
              prefstrErrMsg = strMessage & vbCrLf & vbCrLf & strErrMsg
              Return lisResult
            Else
              If Not IsNothing(datMitarbeiterVorher) Then
                lisMitarbeiter.Add(datMitarbeiterVorher)
              End If
            End If
          End If
          objProtokollEintrag.MitarbVorher = If(IsNothing(datMitarbeiterVorher), New DataObjects.Mitarbeiter(), datMitarbeiterVorher)
        Else
          objProtokollEintrag.MitarbVorher = New DataObjects.Mitarbeiter()
        End If

        ' Gefüllten Protokoll-Eintrag zum Akkumulator-Array hinzufügen
        lisResult.Add(objProtokollEintrag)

      Next objAuslagerung

      ' Alles ok also zurückgeben
      Return lisResult

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return New List(Of DataObjects.ProtokollEintrag)()
    End Try
  End Function

  ''' <summary>
  ''' Builds one protocol entry per device from the check-out state SetStatusGerätCheckInOut stored
  ''' on it, creating a record with no GUID. A device in stock yields a record with empty employee
  ''' number and no dates. A null list throws before the handler, while other errors return an empty
  ''' list with the message set.
  ''' </summary>
  Public Shared Function CreateProtokolleFromGeräte(ByVal plisGeräte As List(Of DataObjects.Gerät), ByRef prefstrErrMsg As String) As List(Of DataObjects.ProtokollEintrag)

    ' This is outside the Try, so it reaches the caller. GetDataGeräteProtokoll's own handler then
    ' shows it.
    If plisGeräte Is Nothing Then
      Throw New ArgumentNullException("plisGeräte")
    End If

    prefstrErrMsg = ""

    Try
      ' Ergebnis-Liste erzeugen
      Dim lisResult As List(Of DataObjects.ProtokollEintrag) = New List(Of DataObjects.ProtokollEintrag)

      ' Durchlaufen der Geräte...
      For Each objGerät As DataObjects.Gerät In plisGeräte

        ' Neues ProtokollEnrity-Objekt erzeugen
        ' und FM_Index festhalten!
        Dim objProtokollEintrag As DataObjects.ProtokollEintrag = New DataObjects.ProtokollEintrag With {.Gerät = objGerät, .Auslagerung = New DataObjects.GeräteVerwaltung With {.FM_Index = objGerät.FM_Index, .CheckOut = objGerät.AusgabeDatum, .CheckIn = objGerät.RückgabeDatum, .Notizen = objGerät.EinAuslagerungsNotizen, .Nummer = objGerät.MitarbNr, .PrjNr = objGerät.PrjNr, .Reparatur = objGerät.Reparatur}}

        ' Hinzufügen
        lisResult.Add(objProtokollEintrag)

      Next objGerät

      ' Ergebnis zurückgeben
      Return lisResult

    Catch ex As Exception

      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      Return New List(Of DataObjects.ProtokollEintrag)()

    End Try

  End Function

  ''' <summary>
  ''' Builds the protocol for the devices' current state. Devices become entries, the optional
  ''' filter keeps those that match, and the kept records are then enriched by
  ''' CreateProtokolleFromAuslagerungen. With pFilter Nothing, all devices stay. After an enrichment
  ''' error the message is shown and the partial list is still returned.
  ''' </summary>
  Public Shared Function GetDataGeräteProtokoll(ByVal plisGeräte As List(Of DataObjects.Gerät), ByVal pFilter As ProtokollFilter) As List(Of DataObjects.ProtokollEintrag)
    Try
      Dim strErrMsg As String = ""

      ' Liste mit sämtlichen Geräten zu Protokollzeilen umwandeln
      ' Über "LAGER" machen wir abschließend transparent, ob jeweils das Gerät im Lager ist!
      Dim lisBasis As List(Of DataObjects.ProtokollEintrag) = CreateProtokolleFromGeräte(plisGeräte, strErrMsg)
      If Not String.IsNullOrEmpty(strErrMsg) Then
        CdMsgBox.ShowMsg(ErrorHelper.TruncateErrMsg(strErrMsg), "Fehlermeldung", strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
        ' CreateProtokolleFromGeräte returns an empty list when it sets a message, so this path
        ' shows the error and returns nothing.
        Return lisBasis
      End If

      ' Zeitraums-Filter werden wie folgt interpretiert:
      ' Alle Ausleihen und Einlagerungen, die sich jeweils mit dem angegebenen "Filter" überscheiden, werdne ins Protokoll aufgenommen

      ' Übereinstimmung ermitteln -> Hierdurch gelangen wir von der Basis-Liste in die Filterliste
      If Not IsNothing(pFilter) Then
        ' Keeps the entries for which pFilter.IsMatch returns True, in their original order.
        lisBasis = lisBasis.Where(AddressOf pFilter.IsMatch).ToList()
      End If

      ' Nun die gefilterte Liste mit Hilfe des Liste-einlesens "umbauen"
      Dim lisResult As List(Of DataObjects.ProtokollEintrag) = CreateProtokolleFromAuslagerungen(lisBasis.Select(Function(x) x.Auslagerung).ToList(), strErrMsg)

      If Not String.IsNullOrEmpty(strErrMsg) Then
        CdMsgBox.ShowMsg(ErrorHelper.TruncateErrMsg(strErrMsg), "Fehlermeldung", strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
      End If

      ' Alles ok also zurückgeben
      Return lisResult

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.ProtokollEintrag)()
    End Try

  End Function

  ''' <summary>
  ''' Reads all check-out records, newest first, joined with device name and defect flag, and
  ''' applies the optional filter. The kept records are then enriched by
  ''' CreateProtokolleFromAuslagerungen. Each preliminary entry carries a minimal Gerät with
  ''' FM_Index, Bezeichnung and Defekt for pFilter.IsMatch; the enrichment later replaces it.
  ''' </summary>
  Public Shared Function GetDataAuslagerungsProtokoll(ByVal pFilter As ProtokollFilter) As List(Of DataObjects.ProtokollEintrag)
    Try
      ' Alle "Auslagerungen" durchlaufen (vom neuesten zum ältesten) und in das Ergebnis-Array eintragen

      Dim strSQL As String = "SELECT gv.*, fm.Defekt, fm.Bezeichnung " &
                             "FROM Plan_Geräteverwaltung AS gv " &
                             "LEFT JOIN Plan_Fahrzeuge_Maschinen AS fm ON gv.FM_Index = fm.FM_Index " &
                             "ORDER BY CheckOut DESC"
      ' The query has no parameters, so Nothing is passed for the parameter collection.
      Dim objDataSet As System.Data.DataSet = ApplicationWinControl.DataAccess.DBSelectDS("Plan", strSQL, Nothing)

      Dim lisResult As List(Of DataObjects.ProtokollEintrag) = New List(Of DataObjects.ProtokollEintrag)

      ' Lesen
      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        Dim datGeräteVerwaltung As New DataObjects.GeräteVerwaltung
        InitDataObjectByDataRow(datGeräteVerwaltung, objDataRow)

        ' The LEFT JOIN keeps records whose device row no longer exists; for those, Bezeichnung
        ' and Defekt come back as DBNull.
        Dim strBezeichnung As String = DataAccess.CStr(objDataRow("Bezeichnung"))
        Dim blnDefekt As Boolean = DataAccess.CBool(objDataRow("Defekt"))

        ' Eintrag vorbereiten
        Dim objProtokollEintrag As DataObjects.ProtokollEintrag = New DataObjects.ProtokollEintrag With {.Auslagerung = datGeräteVerwaltung, .Gerät = New DataObjects.Gerät With {.FM_Index = datGeräteVerwaltung.FM_Index, .Bezeichnung = strBezeichnung, .Defekt = blnDefekt}}

        ' Hinzufügen
        lisResult.Add(objProtokollEintrag)
      Next objDataRow


      If Not IsNothing(pFilter) Then
        lisResult = lisResult.Where(AddressOf pFilter.IsMatch).ToList()
      End If

      ' Nun die gefilterte Liste mit Hilfe des Liste-einlesens "umbauen"
      Dim strErrMsg As String = ""
      Dim lisBasis As List(Of DataObjects.GeräteVerwaltung) = lisResult.Select(Function(x) x.Auslagerung).ToList()
      ' CreateProtokolleFromAuslagerungen keeps input order, so the result stays sorted newest
      ' first.
      Dim lisResultAusgefüllt = CreateProtokolleFromAuslagerungen(lisBasis, strErrMsg)
      If Not String.IsNullOrEmpty(strErrMsg) Then
        CdMsgBox.ShowMsg(ErrorHelper.TruncateErrMsg(strErrMsg), "Fehlermeldung", strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
      End If

      ' Alles ok also zurückgeben
      Return lisResultAusgefüllt

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.ProtokollEintrag)()
    End Try
  End Function

  ''' <summary>
  ''' Tests whether a device is blocked on a day: it looks for a record with Sperre set whose
  ''' CheckOut-to-CheckIn span contains that date. It returns the first match's Notizen as the
  ''' reason, or Nothing when there is no match or after a shown error. A record without CheckIn
  ''' never matches, because a comparison with NULL is not true.
  ''' </summary>
  Public Shared Function CheckDataGeräteVerwaltung(ByVal pdatStichtag As DateTime, ByVal pintFMIndex As Integer) As String

    Try
      ' VDatei einlesen
      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      ' The day goes into the statement as text in dd.MM.yyyy form, so the server must read that
      ' format as a date, taken as midnight of that day.
      Dim strSQLSelect As String = "SELECT * FROM Plan_GeräteVerwaltung " &
                                     "WHERE (CheckOut <= '" & pdatStichtag.ToString("dd.MM.yyyy") & "' AND " &
                                         "CheckIn >= '" & pdatStichtag.ToString("dd.MM.yyyy") & "') AND " &
                                             "(FM_Index = " & pintFMIndex.ToString & ") AND " &
                                                "(Sperre = 'TRUE')"

      ' Select
      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)
      objSQLConnection.Close()
      objSQLConnection = Nothing

      If objDataSet.Tables(0).Rows.Count > 0 Then
        ' ToString turns a DBNull note into an empty string, so a blocked device with no note
        ' returns "" rather than Nothing.
        Return objDataSet.Tables(0).Rows(0)("Notizen").ToString
      Else
        Return Nothing
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Collects records whose Alarm date has been reached and returns them as display-only device
  ''' objects. The record's GUID travels in Suchbegriff, so SetDataGeräteVerwaltungAlarm can clear
  ''' the alarm later. Ausgabe holds the period text. Records whose FM_Index is not in the cached
  ''' Geräte list are skipped.
  ''' </summary>
  Public Shared Function GetDataGeräteVerwaltungAlarm() As List(Of DataObjects.Gerät)
    Try
      Dim lisResult As List(Of DataObjects.Gerät) = New List(Of DataObjects.Gerät)
      ' VDatei einlesen
      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      Dim strSQLSelect As String = "SELECT * FROM Plan_GeräteVerwaltung " &
                               "WHERE Alarm IS NOT NULL"

      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      objSQLAdapter.Fill(objDataSet)

      objSQLConnection.Close()
      objSQLConnection = Nothing

      ' Lesen
      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        Dim datAlarm As DateTime = CDate(objDataRow("Alarm"))

        ' An alarm is due when its date is today or earlier, compared against today at midnight.
        If DateTime.Today >= datAlarm Then
          ' Device details come from the cached Geräte list, which loads it and runs the status
          ' pass on first use.
          Dim datGerät As DataObjects.Gerät = Geräte.Find(Function(g) g.FM_Index = CInt(objDataRow("FM_Index")))
          If Not IsNothing(datGerät) Then
            Dim strPathPicture As String = ApplicationWinControl.EXEPath & "\BilderGeräte\NoImage.jpg"
            If Not String.IsNullOrEmpty(datGerät.BildPfad) Then
              If System.IO.File.Exists(datGerät.BildPfad) Then
                strPathPicture = datGerät.BildPfad
              End If
            End If
            Dim datCheckOut As DateTime? = DataAccess.CDate(objDataRow("CheckOut"))
            Dim strCheckOutCheckIn As String = If(datCheckOut.HasValue, datCheckOut.Value.ToString("dd.MM.yy"), String.Empty)
            Dim datCheckIn As DateTime? = DataAccess.CDate(objDataRow("CheckIn"))
            ' The period is the CheckOut date as dd.MM.yy, extended by "-" and the CheckIn date
            ' only when CheckIn is later. A missing CheckIn makes the comparison not true, so only
            ' the CheckOut date is shown.
            If datCheckIn > datCheckOut Then
              strCheckOutCheckIn += "-" & datCheckIn.Value.ToString("dd.MM.yy")
            End If
            ' Defekt is set to False on the returned object, while Nummer, Bezeichnung and the
            ' master Notizen are copied from the cached device.
            lisResult.Add(New DataObjects.Gerät With {
                   .BildPfad = strPathPicture,
                   .Suchbegriff = DataAccess.CStr(objDataRow("GUID")),
                   .Defekt = False,
                   .Notizen = datGerät.Notizen,
                   .EinAuslagerungsNotizen = DataAccess.CStr(objDataRow("Notizen")),
                   .Bezeichnung = datGerät.Bezeichnung,
                   .Nummer = datGerät.Nummer,
                   .Ausgabe = strCheckOutCheckIn,
                   .AusgabeDatum = datCheckOut,
                   .RückgabeDatum = datCheckIn})
          End If
        End If
      Next objDataRow

      Return lisResult
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return New List(Of DataObjects.Gerät)()
    End Try
  End Function

  ''' <summary>
  ''' Counts the planning rows in Plan_Projektdaten that reference the device, using the row count
  ''' returned by Fill; 0 means no reference was found.
  ''' </summary>
  Public Shared Function GetDataBezügeGeräteWinPlaner(ByVal pintFMIndex As Integer) As Integer

    Try
      ' NummerBezeichnung
      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      Dim strSQLSelect As String = "SELECT * FROM Plan_Projektdaten " &
                                           "WHERE FM_Index = " & pintFMIndex.ToString &
                                           " ORDER BY Datum"

      ' Select
      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      ' Fill returns the number of rows it added, which is the count that is returned.
      Dim intCount As Integer = objSQLAdapter.Fill(objDataSet)
      objSQLConnection.Close()
      objSQLConnection = Nothing

      Return intCount
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Returns the PrjNr of the first planning row for this employee on this day, or Nothing when
  ''' there is none or after a shown error. The query leaves out rows carrying the excluded project
  ''' number written in it. The day is compared as dd.MM.yyyy text, and a Nothing employee number is
  ''' sent as an empty string.
  ''' </summary>
  Public Shared Function GetDataBezügeMitarbeiterWinPlaner(ByVal pstrMitarbeiterNummer As String, ByVal pdatDatum As Date) As String
    Try
      Dim objDataSet As New DataSet
      Dim objSQLConnection As New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      Dim strSQLSelect As String = "SELECT * FROM Plan_Projektdaten " &
                               "WHERE Nummer = @Nummer AND " &
                               "Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "' AND " &
                               "PrjNr <> '99999999'"

      ' Select
      Dim objSQLCommand As New SqlClient.SqlCommand(strSQLSelect, objSQLConnection)
      objSQLCommand.Parameters.AddWithValue("@Nummer", If(pstrMitarbeiterNummer, String.Empty))
      Dim objSQLAdapter As New SqlClient.SqlDataAdapter
      objSQLConnection.Open()
      objSQLAdapter.SelectCommand = objSQLCommand
      Dim intCount As Integer = objSQLAdapter.Fill(objDataSet)
      objSQLConnection.Close()
      objSQLConnection = Nothing

      If intCount > 0 Then
        Return objDataSet.Tables(0).Rows(0)("PrjNr").ToString
      Else
        Return Nothing
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return Nothing
    End Try

  End Function

  ''' <summary>
  ''' Reads the company list from a separate catalogue through its own connection string, built from
  ''' the DataAccess server and credentials instead of the shared one. Each Name shows the company
  ''' name plus RecordNr padded to three digits; for example, RecordNr 7 gives "ABC  (007)". Any
  ''' error returns an empty list without a message.
  ''' </summary>
  Public Shared Function GetFirmen() As List(Of DataObjects.Firma)
    Dim lisResult As List(Of DataObjects.Firma) = New List(Of DataObjects.Firma)

    Try

      ' Single quotes in user and password are doubled, so such a character stays inside the
      ' quoted value of the connection string.
      Dim strSQLConnection As String = "Server='" & ApplicationWinControl.DataAccess.Server &
                                       "';User='" & Replace(ApplicationWinControl.DataAccess.User, "'", "''") &
                                       "';Password='" & Replace(ApplicationWinControl.DataAccess.Password, "'", "''") &
                                       "';initial catalog='Velvelor';Integrated Security='False'"

      Dim objSQLConnection As SqlConnection = New SqlConnection(strSQLConnection)
      objSQLConnection.Open()

      Dim objDataSet As System.Data.DataSet = New DataSet()
      Dim objSQLCommand As SqlCommand = New SqlCommand("SELECT * FROM Velvelor_Firma", objSQLConnection)
      Dim objSQLAdapter As SqlDataAdapter = New SqlDataAdapter With {
        .SelectCommand = objSQLCommand}
      objSQLAdapter.Fill(objDataSet)
      objSQLConnection.Close()
      objSQLConnection = Nothing

      For Each objDataRow As DataRow In objDataSet.Tables(0).Rows
        lisResult.Add(New DataObjects.Firma With {.Nr = CInt(objDataRow("RecordNr")), .Name = objDataRow("Firmenname").ToString & "  (" & CInt(objDataRow("RecordNr")).ToString("000") & ")"})
      Next

    Catch ex As Exception
      Return New List(Of DataObjects.Firma)

    End Try

    Return lisResult

  End Function

  ''' <summary>
  ''' Deletes the check-out record with this GUID, whatever its Sperre value. True means the
  ''' statement ran without error, not that a row was actually removed; a Nothing GUID is sent as an
  ''' empty string.
  ''' </summary>
  Public Shared Function DeleteGerätSperre(ByVal pstrGUID As String) As Boolean
    Dim objSQLConnection As SqlConnection = Nothing

    Try
      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)

      ' Reserverat (interne Laufnummer)
      Dim strSQLDelete As String = String.Empty

      strSQLDelete = "DELETE FROM Plan_GeräteVerwaltung WHERE GUID = @GUID"

      objSQLConnection.Open()

      Dim objSQLCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQLDelete, objSQLConnection)
      objSQLCommand.Parameters.AddWithValue("@GUID", If(pstrGUID, String.Empty))
      objSQLCommand.ExecuteNonQuery()

      Return True

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return False
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' For each device, deletes its master row and then all its check-out records by FM_Index, on one
  ''' connection. An error stops the loop, puts the message in pstrError and returns False; devices
  ''' already handled stay deleted. On success pstrError is left unchanged.
  ''' </summary>
  Public Shared Function DeleteGeräteStamm(ByVal pGeräte As List(Of DataObjects.Gerät), ByRef pstrError As String) As Boolean
    Dim objSQLConnection As SqlConnection = Nothing

    Try
      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      objSQLConnection.Open()

      For Each objGerät As DataObjects.Gerät In pGeräte

        Dim strSQLQuery As String = "DELETE FROM Plan_Fahrzeuge_Maschinen WHERE FM_INDEX = " & objGerät.FM_Index.ToString
        Dim objSQLCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQLQuery, objSQLConnection)
        objSQLCommand.ExecuteNonQuery()

        ' Alle Bezüge von Geräten beim Mitarbeiter löschen
        strSQLQuery = "DELETE FROM Plan_Geräteverwaltung WHERE FM_INDEX = " & objGerät.FM_Index.ToString
        objSQLCommand = New SqlClient.SqlCommand(strSQLQuery, objSQLConnection)
        objSQLCommand.ExecuteNonQuery()

      Next objGerät

      objSQLConnection.Close()
      objSQLConnection = Nothing

      Return True

    Catch ex As Exception
      pstrError = ex.Message
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return False
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try

  End Function

  ''' <summary>
  ''' Writes devices. With pbolEdit True, each row is updated by FM_Index; with False, each is
  ''' inserted as a new displayed machine. Text fields go as parameters, with Nothing sent as an
  ''' empty string; Nummer, Defekt and both dates go into the statement text, the dates as
  ''' dd.MM.yyyy. Anschaffungsdatum and GarantieEnde must have values, since .Value is read. The
  ''' first error returns False, and earlier items stay written.
  ''' </summary>
  Public Shared Function SetDataGerätStamm(pGeräteList As List(Of DataObjects.Gerät), ByVal pbolEdit As Boolean) As Boolean

    Dim objSQLConnection As SqlConnection = Nothing

    Try

      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      objSQLConnection.Open()

      For Each objGeräte As DataObjects.Gerät In pGeräteList
        Dim strSQLInsert As String = String.Empty
        If pbolEdit Then
          strSQLInsert = "UPDATE Plan_Fahrzeuge_Maschinen SET Bezeichnung = @Bezeichnung" &
                                           ", Nummer = " & objGeräte.Nummer.ToString &
                                           ", Defekt = '" & IIf(objGeräte.Defekt, "true", "false").ToString &
                                           "', Notizen = @Notizen" &
                                           ", Bildpfad = @BildPfad" &
                                           ", Anschaffungsdatum = '" & objGeräte.Anschaffungsdatum.Value.ToString("dd.MM.yyyy") &
                                           "', SerienNr = @SerienNr" &
                                           ", BezugsQuelle = @BezugsQuelle" &
                                           ", GarantieEnde = '" & objGeräte.GarantieEnde.Value.ToString("dd.MM.yyyy") &
                                           "', Zubehör = @Zubehoer" &
                                           " WHERE FM_Index = " & objGeräte.FM_Index.ToString
        Else
          ' Each inserted device gets a fresh index from PlanBZPData.GetNewFMIndex. The object's
          ' own FM_Index is not updated with it.
          Dim intFM_Index As Integer = PlanBZPData.GetNewFMIndex(ResourceTyp.Maschine)
          strSQLInsert = "INSERT INTO Plan_Fahrzeuge_Maschinen " &
                   "(FM_Index, Anzeigen, Bezeichnung, Nummer, Notizen, Defekt, Bildpfad, Anschaffungsdatum, SerienNr, BezugsQuelle, GarantieEnde, Zubehör, TomTomID) " &
                   "VALUES (" & intFM_Index.ToString & ", 'TRUE', @Bezeichnung, " & objGeräte.Nummer.ToString & ", @Notizen, '" & IIf(objGeräte.Defekt, "true", "false").ToString & "', @BildPfad, '" & objGeräte.Anschaffungsdatum.Value.ToString("dd.MM.yyyy") & "', @SerienNr, @BezugsQuelle, '" & objGeräte.GarantieEnde.Value.ToString("dd.MM.yyyy") & "', @Zubehoer, @TomTomID)"
        End If

        ' Ausführen des Command
        Dim objSQLCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQLInsert, objSQLConnection)
        objSQLCommand.Parameters.AddWithValue("@Bezeichnung", If(objGeräte.Bezeichnung, String.Empty))
        objSQLCommand.Parameters.AddWithValue("@Notizen", If(objGeräte.Notizen, String.Empty))
        objSQLCommand.Parameters.AddWithValue("@BildPfad", If(objGeräte.BildPfad, String.Empty))
        objSQLCommand.Parameters.AddWithValue("@SerienNr", If(objGeräte.SerienNr, String.Empty))
        objSQLCommand.Parameters.AddWithValue("@BezugsQuelle", If(objGeräte.BezugsQuelle, String.Empty))
        objSQLCommand.Parameters.AddWithValue("@Zubehoer", If(objGeräte.Zubehör, String.Empty))
        ' This parameter exists only in the INSERT text; an update leaves that column as it is.
        If Not pbolEdit Then
          objSQLCommand.Parameters.AddWithValue("@TomTomID", If(objGeräte.TomTomID, String.Empty))
        End If
        objSQLCommand.ExecuteNonQuery()

      Next objGeräte

      objSQLConnection.Close()
      objSQLConnection = Nothing

      Return True

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return False
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try

  End Function

  ''' <summary>
  ''' Inserts one check-out record per item, writing NULL for each missing value. When an insert
  ''' succeeds and notes are present, the notes are placed in front of the device's master notes
  ''' with a timestamp. A failure in one item is shown and the loop moves on, so True only means the
  ''' connection opened and the loop finished.
  ''' </summary>
  Public Shared Function SetDataGeräteVerwaltungOut(ByVal pGeräteVerwaltung As List(Of DataObjects.GeräteVerwaltung)) As Boolean

    Dim objSQLConnection As SqlConnection = Nothing

    Try
      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)
      objSQLConnection.Open()

      For Each objGeräteVerwaltung As DataObjects.GeräteVerwaltung In pGeräteVerwaltung

        Dim objSQLCommand As SqlCommand
        Dim lisParameter As New List(Of SqlParameter)
        Dim strSQLQuery As String = String.Empty
        strSQLQuery = "INSERT INTO Plan_GeräteVerwaltung (GUID, FM_Index, Nummer, CheckOut, CheckIn, PrjNr, Reparatur, Alarm, Notizen, Sperre, Auftrag) " &
                      "VALUES (@GUID, " & objGeräteVerwaltung.FM_Index.ToString & ", "
        lisParameter.Add(New SqlParameter("@GUID", If(objGeräteVerwaltung.GUID, String.Empty)))

        ' Nummer, PrjNr, Notizen and Auftrag are sent as parameters only when present; otherwise
        ' the literal NULL is written. Either way, the column list and the value list stay in the
        ' same order.
        If IsNothing(objGeräteVerwaltung.Nummer) Then
          strSQLQuery &= "NULL, "
        Else
          strSQLQuery &= "@Nummer, "
          lisParameter.Add(New SqlParameter("@Nummer", objGeräteVerwaltung.Nummer))
        End If

        If IsNothing(objGeräteVerwaltung.CheckOut) Then
          strSQLQuery &= "NULL, "
        Else
          ' Dates are written as "dd.MM.yyyy HH:mm" text; seconds are dropped.
          strSQLQuery &= "'" & objGeräteVerwaltung.CheckOut.Value.ToString("dd.MM.yyyy HH:mm") & "', "
        End If

        If IsNothing(objGeräteVerwaltung.CheckIn) Then
          strSQLQuery &= "NULL, "
        Else
          strSQLQuery &= "'" & objGeräteVerwaltung.CheckIn.Value.ToString("dd.MM.yyyy HH:mm") & "', "
        End If

        ' Reparatur is stored only together with a project number; without PrjNr both columns
        ' become NULL.
        If IsNothing(objGeräteVerwaltung.PrjNr) Then
          strSQLQuery &= "NULL, " &
                          "NULL, "
        Else
          strSQLQuery &= "@PrjNr, " &
                            "'" & objGeräteVerwaltung.Reparatur.ToString & "', "
          lisParameter.Add(New SqlParameter("@PrjNr", objGeräteVerwaltung.PrjNr))
        End If

        If IsNothing(objGeräteVerwaltung.Alarm) Then
          strSQLQuery &= "NULL, "
        Else
          strSQLQuery &= "'" & objGeräteVerwaltung.Alarm.ToString & "', "
        End If

        If IsNothing(objGeräteVerwaltung.Notizen) Then
          strSQLQuery &= "NULL, "
        Else
          strSQLQuery &= "@Notizen, "
          lisParameter.Add(New SqlParameter("@Notizen", objGeräteVerwaltung.Notizen))
        End If

        If IsNothing(objGeräteVerwaltung.Sperre) Then
          strSQLQuery &= "NULL, "
        Else
          strSQLQuery &= "'" & objGeräteVerwaltung.Sperre.ToString & "', "
        End If

        ' Unlike the other text fields, an empty Auftrag is also stored as NULL. So Notizen "" is
        ' stored as an empty string, while Auftrag "" becomes NULL.
        If String.IsNullOrEmpty(objGeräteVerwaltung.Auftrag) Then
          strSQLQuery &= "NULL)"
        Else
          strSQLQuery &= "@Auftrag)"
          lisParameter.Add(New SqlParameter("@Auftrag", objGeräteVerwaltung.Auftrag))
        End If

        objSQLCommand = New SqlCommand(strSQLQuery, objSQLConnection)
        objSQLCommand.Parameters.AddRange(lisParameter.ToArray())

        ' The inner handler keeps one failing item from stopping the rest of the list.
        Try
          ' In VB string comparison Nothing equals String.Empty, so missing notes also skip the
          ' master-notes update.
          If objSQLCommand.ExecuteNonQuery() > 0 AndAlso objGeräteVerwaltung.Notizen <> String.Empty Then
            ' The new line reads "dd.MM.yy (HH:mm) text". Existing notes follow after a line
            ' break, so the newest entry comes first.
            Dim strNotizen As String = Date.Today.ToString("dd.MM.yy") & " (" & DateTime.Now.ToString("HH:mm") & ") " & objGeräteVerwaltung.Notizen
            ' The existing notes come from the cached Geräte list, not from a fresh read of the
            ' table.
            Dim datGerät As DataObjects.Gerät = Geräte.Find(Function(g) g.FM_Index = objGeräteVerwaltung.FM_Index)
            If Not IsNothing(datGerät) AndAlso datGerät.Notizen <> String.Empty Then
              strNotizen &= vbCrLf & datGerät.Notizen
            End If
            strSQLQuery = "UPDATE Plan_FAHRZEUGE_MASCHINEN SET Notizen = @Notizen WHERE FM_Index = " & objGeräteVerwaltung.FM_Index.ToString
            objSQLCommand = New SqlCommand(strSQLQuery, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Notizen", strNotizen)
            objSQLCommand.ExecuteNonQuery()
          End If
        Catch ex As Exception
          CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

      Next objGeräteVerwaltung

      Return True

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return False
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try

  End Function

  Public Shared Sub SetDataGeräteVerwaltungAlarm(ByVal pGeräte As List(Of DataObjects.Gerät))

    Dim objSQLConnection As SqlClient.SqlConnection = Nothing

    Try
      objSQLConnection = New SqlClient.SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)

      Dim strWhere As String = String.Empty
      Dim lisParameter As New List(Of SqlParameter)
      For Each objDatGerät As DataObjects.Gerät In pGeräte
        Dim objDatGerätVerwaltung = objDatGerät.Suchbegriff
        ' The suffix is the count of parameters added so far, so the names run @GUID0, @GUID1 and
        ' so on without repeats.
        Dim strParameterName As String = "@GUID" & lisParameter.Count.ToString
        strWhere &= "(GUID = " & strParameterName & ") OR "
        lisParameter.Add(New SqlParameter(strParameterName, If(objDatGerätVerwaltung, String.Empty)))
      Next

      ' Removes the trailing " OR ", which is four characters, left after the last condition.
      strWhere = strWhere.Substring(0, strWhere.Length - 4)

      Dim strSQLUpdate As String = "UPDATE Plan_GeräteVerwaltung SET Alarm = NULL WHERE " & strWhere

      objSQLConnection.Open()

      Dim objSQLCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQLUpdate, objSQLConnection)
      objSQLCommand.Parameters.AddRange(lisParameter.ToArray())
      objSQLCommand.ExecuteNonQuery()

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Checks devices back in. For each FM_Index, every record still open (CheckIn NULL) gets the
  ''' current time as CheckIn, so two open records for one device are both closed. The notes list,
  ''' when given, must line up with pintFM_Index by position and be at least as long. An error stops
  ''' the loop and returns False, and devices already handled stay checked in.
  ''' </summary>
  Public Shared Function SetDataGeräteVerwaltungIn(ByVal pintFM_Index As List(Of Integer), Optional pstrNotizen As List(Of String) = Nothing) As Boolean
    Dim objSQLConnection As SqlConnection = Nothing

    Try
      objSQLConnection = New SqlConnection(ApplicationWinControl.ConnectionString_SQLClient)

      ' Reserverat (interne Laufnummer)
      Dim strSQLUpdate As String = String.Empty
      objSQLConnection.Open()

      For intIndex = 0 To pintFM_Index.Count - 1
        strSQLUpdate = "UPDATE Plan_GeräteVerwaltung SET CheckIn = '" & DateTime.Now.ToString("dd.MM.yyyy HH:mm") &
                       "' WHERE FM_Index = " & pintFM_Index(intIndex).ToString & " AND " &
                         "CheckIn IS NULL"
        Dim objSQLCommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQLUpdate, objSQLConnection)
        objSQLCommand.ExecuteNonQuery()

        ' Blank or whitespace-only notes are skipped. Others are placed in front of the master
        ' notes, in the same format as in SetDataGeräteVerwaltungOut.
        If Not IsNothing(pstrNotizen) AndAlso pstrNotizen(intIndex).Trim <> String.Empty Then
          Dim strNotizen As String = Date.Today.ToString("dd.MM.yy") & " (" & DateTime.Now.ToString("HH:mm") & ") " & pstrNotizen(intIndex)
          Dim datGerät As DataObjects.Gerät = Geräte.Find(Function(m) m.FM_Index = pintFM_Index(intIndex))
          If Not IsNothing(datGerät) AndAlso datGerät.Notizen <> String.Empty Then
            strNotizen &= vbCrLf & datGerät.Notizen
          End If
          strSQLUpdate = "UPDATE Plan_FAHRZEUGE_MASCHINEN SET Notizen = @Notizen WHERE FM_Index = " & pintFM_Index(intIndex).ToString
          objSQLCommand = New SqlCommand(strSQLUpdate, objSQLConnection)
          objSQLCommand.Parameters.AddWithValue("@Notizen", strNotizen)
          objSQLCommand.ExecuteNonQuery()
        End If

      Next

      Return True

    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Return False
    Finally
      If Not IsNothing(objSQLConnection) AndAlso objSQLConnection.State = ConnectionState.Open Then
        objSQLConnection.Close()
        objSQLConnection = Nothing
      End If
    End Try

  End Function

End Class
End Namespace
