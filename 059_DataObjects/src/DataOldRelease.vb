' Copies master data and planning records from an older planner data store into the current SQL
' Server tables. The source is either an Access database file, read through the Jet OLE DB
' provider, or Plan_-prefixed tables in the same SQL Server database. StartImport finds the Access
' file, stores its path in shared state and returns the candidate projects from GetDataOldRelease.
' Each Import method then reads its source table, skips rows whose key is already in the matching
' AppSettings cache, inserts the rest and reloads that cache. ImportTagesplanungStdProjekte writes
' vehicle and machine rows only when they are found in AppSettings.Fahrzeuge or
' AppSettings.Maschinen, so those caches must be current before it runs. Each import records what
' it added in a shared list or counter, and exceptions raised inside an outer Try are shown
' through CdMsgBox.ShowErr rather than passed to the caller.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Windows
Imports CommonPlanBZP.Classes
Imports Common.VB.Dialogs
Imports DataObjects
Imports PlanData

''' <summary>
''' All members are Shared, so the import lists, the counters and the Access file path are
''' process-wide state. A second import run overwrites the results of the first.
''' </summary>
Public Class DataOldRelease

    ''' <summary>
    ''' The database file path is appended directly to this prefix, so DataBaseJet must hold a
    ''' complete file path and not a folder.
    ''' </summary>
    Public Const ConnectionstringJET As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="

    ''' <summary>
    ''' Holds one "PrjNr (PrjBezeichnung)" entry for each project that ImportProjekt inserted. It is
    ''' Nothing until ImportProjekt first runs.
    ''' </summary>
    Private Shared _ImportListProjekte As Generic.List(Of String)

    ''' <summary>
    ''' ReadOnly covers only the reference. Callers receive the live list and can change its
    ''' contents, and the next ImportProjekt call replaces the list.
    ''' </summary>
    Public Shared ReadOnly Property ImportListProjekte() As Generic.List(Of String)
        Get
            Return _ImportListProjekte
        End Get
    End Property

    ''' <summary>
    ''' Holds one "Bezeichnung (Nummer=…)" entry for each employee row that ImportMitarbeiter
    ''' handled in its insert path. Each call starts a new list.
    ''' </summary>
    Private Shared _ImportListMitarbeiter As Generic.List(Of String)

    Public Shared ReadOnly Property ImportListMitarbeiter() As Generic.List(Of String)
        Get
            Return _ImportListMitarbeiter
        End Get
    End Property

    ''' <summary>
    ''' Holds the Bezeichnung of each vehicle or machine inserted by ImportFahrzeugeGeräte. It stays
    ''' empty when that method runs without the Jet provider.
    ''' </summary>
    Private Shared _ImportListFahrzeugeMaschinen As Generic.List(Of String)

    Public Shared ReadOnly Property ImportListFahrzeugeMaschinen() As Generic.List(Of String)
        Get
            Return _ImportListFahrzeugeMaschinen
        End Get
    End Property


    ''' <summary>
    ''' Holds the Bezeichnung of each column (Kolonne) row inserted by ImportKolonnen. Member
    ''' assignments made there are not listed.
    ''' </summary>
    Private Shared _ImportListKolonnen As Generic.List(Of String)

    Public Shared ReadOnly Property ImportListKolonnen() As Generic.List(Of String)
        Get
            Return _ImportListKolonnen
        End Get
    End Property

    ''' <summary>
    ''' Holds the Bezeichnung of each wage type that ImportLohnarten handled in its insert path.
    ''' </summary>
    Private Shared _ImportListLohnarten As Generic.List(Of String)

    Public Shared ReadOnly Property ImportListLohnarten() As Generic.List(Of String)
        Get
            Return _ImportListLohnarten
        End Get
    End Property

    ''' <summary>
    ''' Holds the Bezeichnung of each standard project inserted by ImportStandardprojekte.
    ''' </summary>
    Private Shared _ImportListStdProjekte As Generic.List(Of String)

    Public Shared ReadOnly Property ImportListStdProjekte() As Generic.List(Of String)
        Get
            Return _ImportListStdProjekte
        End Get
    End Property

    ''' <summary>
    ''' Full path to the Access file. StartImport sets it to the chosen folder plus CDPLAN.001, and
    ''' every Jet branch builds its connection string from it.
    ''' </summary>
    Private Shared _DataBaseJet As String

    ''' <summary>
    ''' Public setter, so a caller can skip StartImport's dialog and point the Jet imports at a file
    ''' directly. It must be set before any import method is called with pbolProviderJET True.
    ''' </summary>
    Public Shared Property DataBaseJet() As String
        Get
            Return _DataBaseJet
        End Get
        Set(Value As String)
            _DataBaseJet = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts the employee planning rows that ImportProjekt inserted into Plan_Projektdaten. It is
    ''' reset to 0 at the start of each ImportProjekt call.
    ''' </summary>
    Private Shared _ImportTagesplanungMitarbeiter As Long = 0

    Public Shared ReadOnly Property ImportTagesplanungMitarbeiter() As Long
        Get
            Return _ImportTagesplanungMitarbeiter
        End Get
    End Property

    ''' <summary>
    ''' Counts the vehicle and machine planning rows that ImportProjekt inserted. It is reset
    ''' together with the employee counter.
    ''' </summary>
    Private Shared _ImportTagesplanungFahrzeugeMaschinen As Long = 0

    Public Shared ReadOnly Property ImportTagesplanungFahrzeugeMaschinen() As Long
        Get
            Return _ImportTagesplanungFahrzeugeMaschinen
        End Get
    End Property

    ''' <summary>
    ''' Exposed for the standard-project day planning import, which resets it to 0 at its start.
    ''' </summary>
    Private Shared _ImportTagesplanungStandardProjekte As Long = 0

    Public Shared ReadOnly Property ImportTagesplanungStandardProjekte() As Long
        Get
            Return _ImportTagesplanungStandardProjekte
        End Get
    End Property

    ''' <summary>
    ''' Empties the target tables one by one and reloads each related AppSettings cache right after
    ''' its table is cleared. Later code that relies on those caches then sees empty lists instead
    ''' of stale ones. There is no Try, so a failing DELETE propagates to the caller and leaves the
    ''' earlier tables already cleared. As a Function without a return type or Return, it yields
    ''' Nothing.
    ''' </summary>
    Public Shared Function DeleteAll()
        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        SQLConn.Open()

        ' Each statement runs on its own with no transaction. A failure partway through leaves a
        ' mix of cleared and populated tables.
        Dim SQLCommand As New SqlCommand("DELETE FROM Nachka_Lohnarten", SQLConn)
        SQLCommand.ExecuteNonQuery()
        ' Refreshed right after the delete, so AppSettings.Lohnarten matches the now empty table
        ' before the next table is touched.
        AppSettings.Lohnarten = ProjektData.GetDataLohnarten
        SQLCommand = New SqlCommand("DELETE FROM Plan_Projektdaten", SQLConn)
        SQLCommand.ExecuteNonQuery()
        SQLCommand = New SqlCommand("DELETE FROM Plan_BZP_Projekte", SQLConn)
        SQLCommand.ExecuteNonQuery()
        ' The project list is reloaded only after both Plan_Projektdaten and Plan_BZP_Projekte are
        ' cleared. The reload therefore cannot find planning data that belongs to deleted
        ' projects.
        AppSettings.ProjektList = ProjektData.GetDataProjektAuswahl("", True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
        SQLCommand = New SqlCommand("DELETE FROM Plan_Fahrzeuge_Maschinen", SQLConn)
        SQLCommand.ExecuteNonQuery()
        ' One table holds both kinds of resource, and the first Boolean selects vehicles (True) or
        ' machines (False). That is why one delete is followed by two reloads.
        AppSettings.Fahrzeuge = ProjektData.GetDataFahrzeugeMaschinen(True, True)
        AppSettings.Maschinen = ProjektData.GetDataFahrzeugeMaschinen(False, True)
        SQLCommand = New SqlCommand("DELETE FROM Plan_Kolonne", SQLConn)
        SQLCommand.ExecuteNonQuery()
        ' Columns are reloaded before Plan_Kolonne_Mitarbeiter is cleared. The members loaded with
        ' each column may therefore still reflect the old assignment rows.
        AppSettings.Kolonnen = ProjektData.GetDataKolonnen(False)
        SQLCommand = New SqlCommand("DELETE FROM Plan_Kolonne_Mitarbeiter", SQLConn)
        SQLCommand.ExecuteNonQuery()
        SQLCommand = New SqlCommand("DELETE FROM Plan_Projektdaten", SQLConn)
        SQLCommand.ExecuteNonQuery()
        SQLCommand = New SqlCommand("DELETE FROM SMitarb_Stammdaten", SQLConn)
        SQLCommand.ExecuteNonQuery()
        ' The employee cache is refreshed last, after SMitarb_Stammdaten is emptied.
        ' ImportMitarbeiter's duplicate check reads this cache.
        AppSettings.Mitarbeiter = ProjektData.GetDataMitarbeiter(False, True)

        ' Reached only when every statement succeeded. An exception skips this Close and leaves
        ' the connection for the garbage collector.
        SQLConn.Close()
        SQLConn = Nothing

    End Function

    ''' <summary>
    ''' Entry point that returns the projects offered for import. With pbolProviderJET True it first
    ''' asks for the old data folder and requires a CDPLAN.001 file in it. Otherwise it reads
    ''' straight from the SQL Server Plan_Projekte table. If no folder path comes back from the
    ''' dialog, no Return runs, and the function yields Nothing instead of an empty list.
    ''' </summary>
    Public Shared Function StartImport(pbolProviderJET As Boolean) As Generic.List(Of DataObjects.DataObjectProjekt)

        Try
            If pbolProviderJET Then
                Dim LicCheckFolderBrowserDialog As New FolderBrowserDialog
                ' Cleared before the dialog opens, so a cancelled or failed selection cannot leave
                ' an older path in place for later Jet imports.
                _DataBaseJet = Nothing
                LicCheckFolderBrowserDialog.Description = "Bitte wählen Sie in diesem Dialog den WinPlaner-Datenordner (alte Version) aus."
                LicCheckFolderBrowserDialog.ShowNewFolderButton = False
                ' The dialog's result code is ignored. Only SelectedPath decides what happens
                ' next, and it is empty after a cancel.
                LicCheckFolderBrowserDialog.ShowDialog()
                Dim Path As String = LicCheckFolderBrowserDialog.SelectedPath
                If Not String.IsNullOrEmpty(Path) Then
                    ' Adds a backslash only when the path lacks one. For example, both "D:\Plan"
                    ' and "D:\Plan\" become "D:\Plan\CDPLAN.001".
                    Dim FullPath As String = Path + IIf(Path.EndsWith("\"), "", "\") + "CDPLAN.001"
                    If System.IO.File.Exists(FullPath) Then
                        ' Stored before GetDataOldRelease runs, because that method and every
                        ' later Jet import build their connection string from this shared field.
                        _DataBaseJet = FullPath
                        Return GetDataOldRelease(pbolProviderJET)
                    Else
                        System.Windows.MessageBox.Show("Im ausgewählten Ordner: (" & Path & ") liegt keine Planer-Datenbank vor.", "Auswahl Planer-Verzeichnis...", MessageBoxButton.OK, MessageBoxImage.Information)
                        ' A folder without the file produces an empty list, not Nothing. The
                        ' caller can tell "no database here" apart from a cancelled dialog.
                        Return New Generic.List(Of DataObjects.DataObjectProjekt)
                    End If
                End If
            Else
                ' The SQL Server branch needs no folder and no file check. DataBaseJet is left as
                ' it was.
                Return GetDataOldRelease(pbolProviderJET)
            End If
        Catch ex As Exception
            ' An exception shown here makes the function yield Nothing, because no Return follows.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Reads the project rows from the selected source and wraps each one in a DataObjectProjekt
    ''' with IsSelected True. The caller then starts from a fully selected list. On the Jet path the
    ''' result is limited to PR_Index 2000–2999 rows whose Anzeigen flag is set. On the SQL path it
    ''' covers rows with PR_Index 2000 and higher that are flagged 'TRUE'. Both are sorted by
    ''' PR_NUMMER.
    ''' </summary>
    Public Shared Function GetDataOldRelease(pbolProviderJET As Boolean) As Generic.List(Of DataObjects.DataObjectProjekt)

        Dim result As New DataSet
        Dim ProjekteGefiltert As New Generic.List(Of DataObjects.DataObjectProjekt)

        Try
            Dim ConnectionString As String = String.Empty
            ' Depends on DataBaseJet having been set, normally by StartImport. With Nothing the
            ' connection string ends at "Data Source=" and Open fails into the outer Catch.
            If pbolProviderJET Then
                ConnectionString = ConnectionstringJET + _DataBaseJet
                Dim conn As New OleDbConnection(ConnectionString)
                ' Access stores a set Yes/No field as -1, which is why Anzeigen is compared to -1
                ' here and to 'TRUE' in the SQL Server query.
                Dim SQLCommand As New OleDbCommand("SELECT * FROM Projekte WHERE (PR_Index >= 2000 and PR_Index <= 2999) and (Anzeigen = -1) ORDER BY PR_NUMMER", conn)
                Dim da As New OleDbDataAdapter

                conn.Open()
                da.SelectCommand = SQLCommand
                da.Fill(result)
                conn.Close()
                conn = Nothing
                For Each row As DataRow In result.Tables(0).Rows
                    ' A DBNull Bezeichnung becomes an empty string. PR_Index, PR_NUMMER and
                    ' Reparatur are assigned as they stand, so a DBNull in any of them raises a
                    ' cast error and ends in the outer Catch.
                    ProjekteGefiltert.Add(New DataObjects.DataObjectProjekt With {.Index = row.Item("PR_Index"), .PrjNr = row.Item("PR_NUMMER"), .PrjBezeichnung = IIf(IsDBNull(row.Item("Bezeichnung")), "", row.Item("Bezeichnung")), .Reparatur = row.Item("Reparatur"), .IsSelected = True})
                Next
            Else
                ' The SQL branch reads from the same database that the imports write to, but from
                ' the Plan_-prefixed source tables.
                Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim SQLCommand As New SqlCommand("SELECT * FROM Plan_Projekte WHERE (PR_Index >= 2000) and (Anzeigen = 'TRUE') ORDER BY PR_NUMMER", SQLConn)
                Dim da2 As New SqlDataAdapter

                SQLConn.Open()
                da2.SelectCommand = SQLCommand
                ' An inner Try so that a missing source table can be handled on its own, without
                ' the general error message.
                Try
                    da2.Fill(result)
                Catch sqlEx As SqlException
                    ' SQL Server error 208 means an object name could not be resolved. When the
                    ' Plan_Projekte table does not exist, the method returns an empty list instead
                    ' of reporting an error.
                    If sqlEx.Number = 208 Then
                        If SQLConn.State = ConnectionState.Open Then
                            SQLConn.Close()
                            SQLConn = Nothing
                        End If
                        Return New Generic.List(Of DataObjects.DataObjectProjekt)
                    End If
                    ' Any other SQL error closes the connection and is rethrown, so the outer
                    ' Catch shows it and the function yields Nothing.
                    SQLConn.Close()
                    Throw
                End Try
                SQLConn.Close()
                SQLConn = Nothing
                For Each row As DataRow In result.Tables(0).Rows
                    ' This value is not used afterwards. The object initializer reads PR_Index
                    ' from the row again.
                    Dim Index As Integer = row.Item("PR_Index")
                    ProjekteGefiltert.Add(New DataObjects.DataObjectProjekt With {.Index = row.Item("PR_Index"), .PrjNr = row.Item("PR_NUMMER"), .PrjBezeichnung = IIf(IsDBNull(row.Item("Bezeichnung")), "", row.Item("Bezeichnung")), .Reparatur = row.Item("Reparatur"), .IsSelected = True})
                Next
            End If
            ' Both branches reach this Return only after filling every row. A conversion error on
            ' any row discards the whole list.
            Return ProjekteGefiltert
        Catch ex As Exception
            ' After the error is shown, the function falls off its end and returns Nothing.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Adds employees from the old source into SMitarb_Stammdaten and returns True, then reloads
    ''' AppSettings.Mitarbeiter. A row is skipped when its MA_Nummer is not numeric, when the number
    ''' already exists in the cache, or when its leaving date lies before today. If the SQL source
    ''' cannot be read, the method returns False. Other exceptions are shown and yield the default
    ''' False.
    ''' </summary>
    Public Shared Function ImportMitarbeiter(pbolProviderJET As Boolean) As Boolean
        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        ' Holds the last RecordNr handed out by the retry path. It starts at 0 so the database
        ' maximum is fetched only once per call and then counted up locally.
        Dim NewRecNrMitarbeiter As Integer = 0

        Try
            ' A new list on every call, so the property only reports this run.
            _ImportListMitarbeiter = New Generic.List(Of String)

            Dim ConnectionString As String = String.Empty
            Dim result As New DataSet
            If pbolProviderJET Then
                ConnectionString = ConnectionstringJET + _DataBaseJet
                Dim conn As New OleDbConnection(ConnectionString)
                ' The employee number '99999999' is excluded at the source, so that number is
                ' never copied into the master data.
                Dim SQLCommand As New OleDbCommand("SELECT * FROM Mitarbeiter WHERE Anzeigen =-1  AND MA_Nummer <> '99999999'", conn)
                Dim da As New OleDbDataAdapter

                conn.Open()
                da.SelectCommand = SQLCommand
                da.Fill(result)
                conn.Close()
                conn = Nothing
            Else
                Dim SQLConn2 As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                ' The SQL Server source gets the same filter, with 'TRUE' in place of Access's -1.
                Dim SQLCommand As New SqlCommand("SELECT * FROM Plan_Mitarbeiter WHERE Anzeigen = 'TRUE' AND MA_Nummer <> '99999999'", SQLConn2)
                Dim da As New SqlDataAdapter
                SQLConn2.Open()
                da.SelectCommand = SQLCommand
                ' A failure to read Plan_Mitarbeiter, for example a missing table, returns False
                ' without a message. The import of other data can continue.
                Try
                    da.Fill(result)
                Catch ex As Exception
                    SQLConn2.Close()
                    SQLConn2 = Nothing
                    Return False
                End Try
                SQLConn2.Close()
                SQLConn2 = Nothing
            End If

            For Each row As DataRow In result.Tables(0).Rows
                ' Both fields are cast to String directly. A DBNull MA_Nummer or Bezeichnung
                ' raises an exception that ends the whole loop in the outer Catch.
                Dim Nr As String = row.Item("MA_Nummer")
                Dim Name As String = row.Item("Bezeichnung")
                Dim intNr As Integer
                ' The comparison is numeric, not textual. For example, source "0042" and an
                ' existing "42" both parse to 42, count as the same employee, and the row is
                ' skipped.
                If Int32.TryParse(Nr, intNr) Then
                    Dim blnInDB As Boolean = False
                    ' A linear scan of the cache for every source row. Existing entries whose
                    ' Nummer is not numeric can never match.
                    For Each MA In AppSettings.Mitarbeiter
                        Dim Nummer As Int32
                        If Int32.TryParse(MA.Nummer, Nummer) Then
                            If intNr = Nummer Then
                                blnInDB = True
                                Exit For
                            End If
                        End If
                    Next
                    ' Rows added earlier in this same loop are not in the cache yet. A number that
                    ' appears twice in the source is therefore inserted twice.
                    If Not blnInDB Then
                        Dim swGültig As Boolean = True
                        ' An empty Austritt_Datum counts as still employed. A leaving date equal
                        ' to today still counts as valid, because only dates strictly before
                        ' Date.Today are rejected.
                        If Not IsDBNull(row.Item("Austritt_Datum")) Then
                            If row.Item("Austritt_Datum") < Date.Today Then
                                swGültig = False
                            End If
                        End If

                        If swGültig Then
                            ' @Nummer fills both Nummer and Personalnummer. The first attempt
                            ' leaves RecordNr to the database.
                            Dim SQLStr As String = "INSERT INTO SMitarb_Stammdaten (Nummer, Personalnummer, Name1, Strasse, PLZ1, Ort, Telefon1, Geburtstag, Aktiv) VALUES (@Nummer, @Nummer, @Name1, @Strasse, @PLZ1, @Ort, @Telefon1, @Geburtstag, 'true')"
                            ' The target connection opens lazily, so a run that inserts nothing
                            ' never opens it.
                            If SQLConn.State <> ConnectionState.Open Then
                                SQLConn.Open()
                            End If
                            Dim SQLCommand As New SqlCommand(SQLStr, SQLConn)
                            AddMitarbeiterParameter(SQLCommand, row)
                            ' The first insert is attempted without an explicit RecordNr. The
                            ' Catch below retries with a locally counted RecordNr only when
                            ' Err.Number is 5.
                            Try
                                SQLCommand.ExecuteNonQuery()
                            Catch ex As SqlClient.SqlException
                                ' For any other SqlException the row is silently not inserted, yet
                                ' execution continues to the line that adds it to the import list.
                                If Err.Number = 5 Then
                                    If NewRecNrMitarbeiter = 0 Then
                                        ' Gets the starting point from the database once. Each
                                        ' retry then adds 1, so with a starting value of 120 the
                                        ' first retry uses 121 and the next uses 122.
                                        NewRecNrMitarbeiter = ProjektData.GetNewRecordNrMitarbeiter
                                    End If
                                    NewRecNrMitarbeiter += 1
                                    ' RecordNr is written into the SQL text as a number. The
                                    ' remaining columns are bound again through
                                    ' AddMitarbeiterParameter, because a new command object has no
                                    ' parameters.
                                    SQLStr = "INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Personalnummer, Name1, Strasse, PLZ1, Ort, Telefon1, Geburtstag, Aktiv) VALUES (" & NewRecNrMitarbeiter.ToString & ", @Nummer, @Nummer, @Name1, @Strasse, @PLZ1, @Ort, @Telefon1, @Geburtstag, 'true')"
                                    SQLCommand = New SqlCommand(SQLStr, SQLConn)
                                    AddMitarbeiterParameter(SQLCommand, row)
                                    SQLCommand.ExecuteNonQuery()
                                End If
                            End Try
                            ' Reached after either insert path and after a swallowed SqlException.
                            ' The list records rows the method attempted to insert.
                            _ImportListMitarbeiter.Add(row.Item("Bezeichnung") & " (Nummer=" & Nr & ")")
                        End If
                    End If
                End If
            Next
            ' Checked because the connection is opened only on the first insert.
            If SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            SQLConn = Nothing

            ' Reloaded so later steps, such as the column import's member lookup, see the new
            ' employees.
            AppSettings.Mitarbeiter = ProjektData.GetDataMitarbeiter(False, True)
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Imports columns (Kolonnen) and their member assignments. It first loads the source employee,
    ''' column and column-member tables, then inserts each column whose KO_Index is missing from
    ''' AppSettings.Kolonnen, reloads that cache, and only then writes the member rows. Members can
    ''' only be matched against columns and employees that are already in the reloaded cache. It
    ''' returns True on success and False when the SQL source employee table cannot be read.
    ''' </summary>
    Public Shared Function ImportKolonnen(pbolProviderJET As Boolean) As Boolean
        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        Try
            _ImportListKolonnen = New Generic.List(Of String)

            Dim Connectionstring As String = String.Empty

            ' The source employee table is loaded unfiltered. It serves only to translate each
            ' member row's MA_Index into an MA_Nummer.
            Dim SMA As New DataSet
            Dim KO As New DataSet
            Dim KO_MA As New DataSet
            If pbolProviderJET Then
                Connectionstring = ConnectionstringJET + _DataBaseJet
                Dim dbconnection As New OleDbConnection(Connectionstring)
                Dim SQLCommand As New OleDbCommand("SELECT * FROM Mitarbeiter", dbconnection)
                Dim da As New OleDbDataAdapter

                dbconnection.Open()

                da.SelectCommand = SQLCommand
                da.Fill(SMA)

                SQLCommand = New OleDbCommand("SELECT * FROM Kolonne", dbconnection)
                da.SelectCommand = SQLCommand
                da.Fill(KO)

                SQLCommand = New OleDbCommand("SELECT * FROM Kolonne_Mitarbeiter", dbconnection)
                ' A separate adapter, so the column-member table lands in its own DataSet as
                ' Tables(0).
                Dim daKoMa As New OleDbDataAdapter(SQLCommand)
                daKoMa.Fill(KO_MA)

                dbconnection.Close()
                dbconnection = Nothing
            Else
                Dim SQLConn2 As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim SQLCommand As New SqlCommand("SELECT * FROM Plan_Mitarbeiter", SQLConn2)
                Dim da As New SqlDataAdapter
                SQLConn2.Open()
                da.SelectCommand = SQLCommand
                Try
                    da.Fill(SMA)
                Catch ex As Exception
                    SQLConn2.Close()
                    ' Only the target connection variable is cleared here, and the early return
                    ' leaves SQLConn2 closed but still assigned.
                    SQLConn = Nothing
                    Return False
                End Try
                SQLCommand = New SqlCommand("SELECT * FROM Plan_Kolonne", SQLConn2)
                da.SelectCommand = SQLCommand
                ' Unlike the first fill, failures reading Plan_Kolonne or Plan_Kolonne_Mitarbeiter
                ' are not caught here. They reach the outer Catch and are shown as an error.
                da.Fill(KO)

                SQLCommand = New SqlCommand("SELECT * FROM Plan_Kolonne_Mitarbeiter", SQLConn2)
                da = New SqlDataAdapter(SQLCommand)
                da.Fill(KO_MA)
                SQLConn2.Close()
                SQLConn2 = Nothing
            End If

            For Each row As DataRow In KO.Tables(0).Rows
                ' Duplicate detection uses KO_Index only. A source column whose index already
                ' exists is skipped even if its name differs.
                If IsNothing(AppSettings.Kolonnen.Find(Function(item) item.KO_Index = row.Item("KO_Index"))) Then
                    ' KO_Index is taken over from the source as the key, so new columns keep their
                    ' old index numbers. The member rows later depend on exactly that.
                    Dim SQLStr As String = "INSERT INTO Plan_Kolonne (KO_Index, Bezeichnung, Kurzbezeichnung) VALUES (" & row.Item("KO_Index").ToString & ", @Bezeichnung, @Kurzbezeichnung)"
                    If SQLConn.State <> ConnectionState.Open Then
                        SQLConn.Open()
                    End If
                    Dim SQLCommand As New SqlCommand(SQLStr, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@Bezeichnung", SqlText(row.Item("Bezeichnung")))
                    SQLCommand.Parameters.AddWithValue("@Kurzbezeichnung", SqlText(row.Item("Kurzbezeichnung")))
                    SQLCommand.ExecuteNonQuery()
                    ' The raw Bezeichnung is added. A DBNull here fails the cast to String and
                    ' lands in the outer Catch.
                    _ImportListKolonnen.Add(row.Item("Bezeichnung"))
                End If
            Next
            ' Must run before the member loop, because that loop looks up each column, including
            ' the ones just inserted, in this cache.
            AppSettings.Kolonnen = ProjektData.GetDataKolonnen(False)

            For Each row As DataRow In KO_MA.Tables(0).Rows
                ' A missing KO_Index or MA_Index becomes 0, which normally matches nothing and
                ' leaves the row without effect.
                Dim intKO_Index As Integer = IIf(IsDBNull(row.Item("KO_Index")), 0, row.Item("KO_Index"))
                Dim intMA_Index As Integer = IIf(IsDBNull(row.Item("MA_Index")), 0, row.Item("MA_Index"))
                ' Looks up the source employee by MA_Index to get the employee number that the
                ' target tables use.
                Dim SMARows() As DataRow = SMA.Tables(0).Select("MA_Index = " & intMA_Index.ToString)
                If SMARows.Length > 0 Then
                    Dim strNr As String = SMARows(0).Item("MA_Nummer")
                    Dim objKO As DataObjectKolonne = AppSettings.Kolonnen.Find(Function(item) item.KO_Index = intKO_Index)
                    If Not IsNothing(objKO) Then
                        ' The employee must already appear in the column's cached member list by
                        ' Nummer. Only that cached entry's Checked flag decides whether the row is
                        ' written.
                        Dim objMA As DataObjectMitarbeiter = objKO.Mitarbeiter.Find(Function(item) item.Nummer = strNr)
                        If Not IsNothing(objMA) Then
                            ' Entries whose Checked flag is set are left alone. All other matched
                            ' entries are replaced by a delete followed by an insert.
                            If Not objMA.Checked Then
                                If SQLConn.State <> ConnectionState.Open Then
                                    SQLConn.Open()
                                End If
                                ' Removes any existing assignment row for this KO_Index and
                                ' MA_Index pair before inserting, so a repeated run does not pile
                                ' up duplicates for that key.
                                Dim SQLStr As String = "DELETE FROM Plan_Kolonne_Mitarbeiter WHERE KO_Index = " & intKO_Index.ToString & " AND MA_Index = " & intMA_Index.ToString
                                Dim SQLCommand As New SqlCommand(SQLStr, SQLConn)
                                SQLCommand.ExecuteNonQuery()
                                ' The new row stores the employee by Nummer with both leader flags
                                ' false. Leader roles from the source are not carried over.
                                SQLStr = "INSERT INTO Plan_Kolonne_Mitarbeiter (KO_Index, Bau_Leiter, Techn_Leiter, Nummer) VALUES (" & intKO_Index.ToString & ", 'false', 'false', @Nummer)"
                                SQLCommand = New SqlCommand(SQLStr, SQLConn)
                                SQLCommand.Parameters.AddWithValue("@Nummer", SqlText(strNr))
                                SQLCommand.ExecuteNonQuery()
                            End If
                        End If
                    End If
                End If
            Next

            If SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            SQLConn = Nothing

            ' Reloaded again so the cached member lists reflect the assignments written above.
            AppSettings.Kolonnen = ProjektData.GetDataKolonnen(False)
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Copies active wage types (Lohnarten) from the source into Nachka_Lohnarten. A row is skipped
    ''' when its LA_Nummer matches an existing cache entry numerically. The number is stored as
    ''' four-digit text, Faktor defaults to 100 and Stundensatz defaults to 0. The method returns
    ''' True and reloads AppSettings.Lohnarten, or returns False if the SQL source cannot be read.
    ''' </summary>
    Public Shared Function ImportLohnarten(pbolProviderJET As Boolean) As Boolean

        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        ' Starts at 0 implicitly and is filled from the database at most once per call, the same
        ' way as the employee import's RecordNr counter.
        Dim NewRecNrLohnarten As Integer

        Try
            _ImportListLohnarten = New Generic.List(Of String)

            Dim ConnectionString As String = String.Empty
            Dim result As New DataSet
            If pbolProviderJET Then
                ConnectionString = ConnectionstringJET + _DataBaseJet
                Dim conn As New OleDbConnection(ConnectionString)
                Dim SQLCommand As New OleDbCommand("SELECT * FROM Lohnarten WHERE Anzeigen = -1", conn)
                Dim da As New OleDbDataAdapter

                conn.Open()
                da.SelectCommand = SQLCommand
                da.Fill(result)
                conn.Close()
                conn = Nothing
            Else
                Dim SQLConn2 As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim SQLCommand As New SqlCommand("SELECT * FROM Plan_Lohnarten WHERE Anzeigen = 'TRUE'", SQLConn2)
                Dim da As New SqlDataAdapter
                SQLConn2.Open()
                da.SelectCommand = SQLCommand
                Try
                    da.Fill(result)
                Catch ex As Exception
                    SQLConn2.Close()
                    SQLConn2 = Nothing
                    Return False
                End Try
                SQLConn2.Close()
                SQLConn2 = Nothing
            End If

            For Each row As DataRow In result.Tables(0).Rows
                Dim blnInDB As Boolean = False
                For Each LO In AppSettings.Lohnarten
                    Dim Nummer As Int32
                    If Int32.TryParse(LO.Nummer, Nummer) Then
                        ' Compares the source number with the parsed cache number. For example,
                        ' LA_Nummer 7 matches an existing "0007", so the row counts as present.
                        If row.Item("LA_Nummer") = Nummer Then
                            blnInDB = True
                            Exit For
                        End If
                    End If
                Next
                If Not blnInDB Then
                    ' Pads to four digits to match the stored form. For example, LA_Nummer 7
                    ' becomes "0007" and 123 becomes "0123".
                    Dim strNr As String = CInt(row.Item("LA_Nummer")).ToString("0000")
                    Dim intFaktor As Integer = 0
                    If IsDBNull(row.Item("Faktor")) Then
                        ' A missing factor is stored as 100.
                        intFaktor = 100
                    Else
                        intFaktor = row.Item("Faktor")
                    End If
                    Dim dblLohnsatz As Double = 0
                    If Not IsDBNull(row.Item("Stundensatz")) Then
                        dblLohnsatz = row.Item("Stundensatz")
                    End If
                    ' Stundensatz is formatted to two decimals and any comma becomes a dot, so the
                    ' SQL literal does not depend on the culture. For example, 12.5 on a German
                    ' system first gives "12,50" and is written as 12.50. Only Bezeichnung is
                    ' bound as a parameter.
                    Dim SQLStr As String = "INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Faktor, Festbetrag, ExportLohn) VALUES ('" & strNr & "', @Bezeichnung, " & intFaktor.ToString & ", " & dblLohnsatz.ToString("0.00").Replace(",", ".") & ", 'false')"
                    If SQLConn.State <> ConnectionState.Open Then
                        SQLConn.Open()
                    End If
                    Dim SQLCommand As New SqlCommand(SQLStr, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@Bezeichnung", SqlText(row.Item("Bezeichnung")))
                    ' Same retry pattern as the employee import. Only when Err.Number is 5 is the
                    ' insert repeated with an explicit RecordNr. Other SqlExceptions are swallowed
                    ' and the row is still listed.
                    Try
                        SQLCommand.ExecuteNonQuery()
                    Catch ex As SqlClient.SqlException
                        If Err.Number = 5 Then
                            If NewRecNrLohnarten = 0 Then
                                NewRecNrLohnarten = ProjektData.GetNewRecordNrLohnarten
                            End If
                            NewRecNrLohnarten += 1
                            SQLStr = "INSERT INTO Nachka_Lohnarten (RecordNr, Nummer, Bezeichnung, Faktor, Festbetrag, ExportLohn) VALUES (" & NewRecNrLohnarten.ToString & ", '" & strNr & "', @Bezeichnung, " & intFaktor.ToString & ", " & dblLohnsatz.ToString("0.00").Replace(",", ".") & ", 'false')"
                            SQLCommand = New SqlCommand(SQLStr, SQLConn)
                            SQLCommand.Parameters.AddWithValue("@Bezeichnung", SqlText(row.Item("Bezeichnung")))
                            SQLCommand.ExecuteNonQuery()
                        End If
                    End Try
                    ' Added after either insert path, so it records the rows the method attempted.
                    _ImportListLohnarten.Add(row.Item("Bezeichnung"))
                End If
            Next
            If SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            SQLConn = Nothing

            ' Reloaded so that a second run within the session sees the new numbers and skips
            ' them.
            AppSettings.Lohnarten = ProjektData.GetDataLohnarten
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Imports standard projects, the source rows with PR_Index 1000–1999, into
    ''' Plan_BZP_ProjekteStandard. PR_Index becomes StdPrjIndex. Rows with a blank Bezeichnung, and
    ''' rows whose index is already in AppSettings.ProjektListStandard, are skipped. The method
    ''' returns True and reloads that cache, or returns False if the SQL source cannot be read.
    ''' </summary>
    Public Shared Function ImportStandardprojekte(pbolProviderJET As Boolean) As Boolean
        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        Try
            _ImportListStdProjekte = New Generic.List(Of String)

            Dim ConnectionString As String = String.Empty
            Dim result As New DataSet
            If pbolProviderJET Then
                ConnectionString = ConnectionstringJET + _DataBaseJet
                Dim conn As New OleDbConnection(ConnectionString)
                ' Unlike the project query, this one has no Anzeigen filter. Hidden standard
                ' projects are imported as well.
                Dim SQLCommand As New OleDbCommand("SELECT * FROM Projekte WHERE PR_Index >= 1000 and PR_Index <= 1999", conn)
                Dim da As New OleDbDataAdapter

                conn.Open()
                da.SelectCommand = SQLCommand
                da.Fill(result)
                conn.Close()
                conn = Nothing
            Else
                Dim SQLConn2 As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim SQLCommand As New SqlCommand("SELECT * FROM Plan_Projekte WHERE PR_Index >= 1000 and PR_Index <= 1999", SQLConn2)
                Dim da As New SqlDataAdapter
                SQLConn2.Open()
                da.SelectCommand = SQLCommand
                Try
                    da.Fill(result)
                Catch ex As Exception
                    SQLConn2.Close()
                    SQLConn2 = Nothing
                    Return False
                End Try
                SQLConn2.Close()
                SQLConn2 = Nothing
            End If

            For Each row As DataRow In result.Tables(0).Rows
                ' SqlText turns DBNull into an empty string, so a missing Bezeichnung counts as
                ' blank and the row is skipped before any cast can fail.
                If Not String.IsNullOrWhiteSpace(SqlText(row.Item("Bezeichnung"))) AndAlso IsNothing(AppSettings.ProjektListStandard.Find(Function(item) item.StdPrjIndex = row.Item("PR_Index"))) Then
                    Dim strKurzbez As String = String.Empty
                    ' The short name is the first two characters of the name. For example,
                    ' "Urlaub" gives "Ur". A one-character name leaves the short name empty.
                    If Not String.IsNullOrEmpty(row.Item("Bezeichnung")) AndAlso row.Item("Bezeichnung").ToString.Length >= 2 Then
                        strKurzbez = row.Item("Bezeichnung").ToString.Substring(0, 2)
                    End If
                    ' New rows are valid for both employees and vehicles or devices and are not
                    ' fixed. StdPrjIndex comes from the source PR_Index.
                    Dim SQLStr As String = "INSERT INTO Plan_BZP_ProjekteStandard (StdPrjIndex, Bezeichnung, Kurzbezeichnung, GültigMitarbeiter, GültigFahrzeugGerät, Fix) VALUES (" & row.Item("PR_Index").ToString & ", @Bezeichnung, @Kurzbezeichnung, 'TRUE', 'TRUE', 'FALSE')"
                    If SQLConn.State <> ConnectionState.Open Then
                        SQLConn.Open()
                    End If
                    Dim SQLCommand As New SqlCommand(SQLStr, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@Bezeichnung", SqlText(row.Item("Bezeichnung")))
                    SQLCommand.Parameters.AddWithValue("@Kurzbezeichnung", SqlText(strKurzbez))
                    SQLCommand.ExecuteNonQuery()
                    _ImportListStdProjekte.Add(row.Item("Bezeichnung"))
                End If
            Next
            If SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            SQLConn = Nothing

            ' Refreshed so ImportTagesplanungStdProjekte and later runs find the new standard
            ' projects.
            AppSettings.ProjektListStandard = ProjektData.GetDataProjektAuswahlStandard("")
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Copies day planning on standard projects (PR_Index 1000–1999) from pdatStichtag onward into
    ''' Plan_Projektdaten. Every inserted row gets PrjNr 99999999 and carries the standard project
    ''' index in StdPrjIndex. Source rows already present in the target are skipped. For employees,
    ''' presence means the same StdPrjIndex, Datum and Nummer. For vehicles and machines, it means
    ''' the same FM_Index and Datum. It returns True, or False when a source query fails.
    ''' </summary>
    Public Shared Function ImportTagesplanungStdProjekte(pbolProviderJET As Boolean, pdatStichtag As Date) As Boolean

        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        ' Snapshot of the existing standard-project rows. It is taken once before the loops, so
        ' rows inserted during this call are not part of the duplicate check.
        Dim dsPrjFirestRscData = New DataSet()
        Dim SQLCommand = New SqlCommand("SELECT * FROM Plan_Projektdaten WHERE (StdPrjIndex >= 1000 AND StdPrjIndex <= 1999)", SQLConn)
        Dim da = New SqlDataAdapter()
        da.SelectCommand = SQLCommand
        ' This connection is opened outside the Try, so a failure to connect or read here reaches
        ' the caller as an exception instead of a message box. It stays open and is used for every
        ' insert below.
        SQLConn.Open()
        da.Fill(dsPrjFirestRscData)

        Try
            ' Reset at the start of the run.
            _ImportTagesplanungStandardProjekte = 0

            Dim ConnectionString As String = String.Empty
            Dim resultProjMtas As New DataSet
            Dim resultProjFms As New DataSet
            If pbolProviderJET Then
                ' Access needs its own date literal syntax, so the cutoff date is formatted by a
                ' helper instead of being quoted as text.
                Dim strDatInDbAccess = Common.VB.Classes.DateTimeFunctions.GetDateForAccess(pdatStichtag)

                ' Joins the planning rows with the employee table so that each row carries
                ' MA_NUMMER, which is the key the target table uses.
                Dim strAccessProjMta As String = "SELECT PLANUNG_MITARBEITER.*, MITARBEITER.MA_NUMMER" + _
                                         " FROM MITARBEITER INNER JOIN PLANUNG_MITARBEITER ON MITARBEITER.MA_INDEX = PLANUNG_MITARBEITER.MA_INDEX" + _
                                         " WHERE (PLANUNG_MITARBEITER.PR_INDEX >= 1000 AND PLANUNG_MITARBEITER.PR_INDEX <= 1999)" + _
                                         " AND (PLANUNG_MITARBEITER.DATUM >= " + strDatInDbAccess + ")"
                ConnectionString = ConnectionstringJET + _DataBaseJet
                Dim dbconnection As New OleDbConnection(ConnectionString)
                Dim SQLCommandProjMta As New OleDbCommand(strAccessProjMta, dbconnection)
                Dim daProjMta As New OleDbDataAdapter()
                dbconnection.Open()
                daProjMta.SelectCommand = SQLCommandProjMta
                Try
                    daProjMta.Fill(resultProjMtas)
                Catch ex As Exception
                    dbconnection.Close()
                    dbconnection = Nothing
                    SQLConn.Close()
                    ' Source read failures close both connections and return False without showing
                    ' a message.
                    Return False
                End Try

                ' Joins with Projekte for PR_NUMMER. Only the FM_INDEX, PR_INDEX, DATUM and DAUER
                ' columns are used below.
                Dim strAccessProjFms As String = "SELECT PLANUNG_FM.*, Projekte.PR_NUMMER" + _
                                             " FROM Projekte INNER JOIN Planung_FM ON Projekte.PR_INDEX = Planung_FM.PR_INDEX" + _
                                             " WHERE (PLANUNG_FM.PR_INDEX >= 1000) AND (PLANUNG_FM.PR_INDEX <= 1999) AND" + _
                                             " (DATUM >= " + strDatInDbAccess + ")"
                SQLCommandProjMta = New OleDbCommand(strAccessProjFms, dbconnection)
                daProjMta = New OleDbDataAdapter()
                daProjMta.SelectCommand = SQLCommandProjMta
                Try
                    daProjMta.Fill(resultProjFms)
                Catch ex As Exception
                    dbconnection.Close()
                    dbconnection = Nothing
                    SQLConn.Close()
                    Return False
                End Try

                dbconnection.Close()
                dbconnection = Nothing
            Else
                Dim strSqlProjMta As String = "SELECT Plan_PLANUNG_MITARBEITER.*, Plan_MITARBEITER.MA_NUMMER" + _
                                                         " FROM Plan_MITARBEITER INNER JOIN Plan_PLANUNG_MITARBEITER ON Plan_MITARBEITER.MA_INDEX = Plan_PLANUNG_MITARBEITER.MA_INDEX" + _
                                                         " WHERE (Plan_PLANUNG_MITARBEITER.PR_INDEX >= 1000) AND (Plan_PLANUNG_MITARBEITER.PR_INDEX <= 1999)" + _
                                                         " AND (Plan_PLANUNG_MITARBEITER.DATUM >= '" + pdatStichtag.ToString("dd.MM.yyyy") + " ')"
                Dim dbconnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim sqlcommandProjMta As New SqlCommand(strSqlProjMta, dbconnection)
                Dim daProjMta As New SqlDataAdapter
                dbconnection.Open()
                daProjMta.SelectCommand = sqlcommandProjMta
                Try
                    daProjMta.Fill(resultProjMtas)
                Catch ex As Exception
                    dbconnection.Close()
                    dbconnection = Nothing
                    SQLConn.Close()
                    Return False
                End Try
                Dim strSqlProjFms As String = "SELECT Plan_PLANUNG_FM.*, Plan_Projekte.PR_NUMMER" + _
                                         " FROM Plan_Projekte INNER JOIN Plan_Planung_FM ON Plan_Projekte.PR_INDEX = Plan_Planung_FM.PR_INDEX" + _
                                         " WHERE (Plan_PLANUNG_FM.PR_INDEX >= 1000) AND (Plan_PLANUNG_FM.PR_INDEX <= 1999) AND" + _
                                         " (DATUM >= '" + pdatStichtag.ToString("dd.MM.yyyy") + "')"
                sqlcommandProjMta = New SqlCommand(strSqlProjFms, dbconnection)
                daProjMta = New SqlDataAdapter
                daProjMta.SelectCommand = sqlcommandProjMta
                Try
                    daProjMta.Fill(resultProjFms)
                Catch ex As Exception
                    dbconnection.Close()
                    dbconnection = Nothing
                    SQLConn.Close()
                    Return False
                End Try
                dbconnection.Close()
                dbconnection = Nothing
            End If

            ' nur wenn mta im import nicht im sql existiert wird auch neuer rec in sql angelegt, nach ev. bestehende sql datem kümmern wir uns nicht
            ' --> wenn eine Tagesplanung mit einem alten Sql-DAtenbestand mehrfach importiert wird, dann wird eigtl. derselbe Datenstamm ohnedies ausgetauscht
            For Each rowProjMtaSrc As DataRow In resultProjMtas.Tables(0).Rows
                ' The filter matches Datum by the row's DateTime.ToString text. For example, a
                ' date of 1 March 2024 is compared as the current culture's full date-and-time
                ' string, not as a date value.
                Dim rowsExisting() As DataRow = dsPrjFirestRscData.Tables(0).Select("StdPrjIndex = " & rowProjMtaSrc.Item("PR_INDEX").ToString & " AND Datum = '" & rowProjMtaSrc.Item("DATUM").ToString & "' AND Nummer = '" & rowProjMtaSrc.Item("MA_NUMMER") & "'")
                If rowsExisting.Length = 0 Then
                    Dim ProjMtaGuid As Guid = Guid.NewGuid
                    Dim strGuid = ProjMtaGuid.ToString
                    ' Inferred as Integer. Every standard-project row is written with PrjNr
                    ' 99999999, and its real reference is StdPrjIndex.
                    Dim strPrjNumber = 99999999
                    Dim intVMTyp = 0
#Region "SqlStr Projektdaten for Mitarbeiter"
                    ' Employee rows are always written with Dauer 3, both VM and NM set to TRUE,
                    ' and Typ 0. The source DAUER of employee rows is not used. Only Nummer is
                    ' bound as a parameter.
                    Dim Str As String = "INSERT INTO Plan_Projektdaten " +
                                        "(" +
                                        "GUID, " +
                                        "PrjNr, " +
                                        "Datum, " +
                                        "FM_Index, " +
                                        "Nummer, " +
                                        "Dauer, " +
                                        "BL, " +
                                        "TL, " +
                                        "VM, " +
                                        "NM, " +
                                        "Typ, " +
                                        "Reparatur, " +
                                        "StdPrjIndex" +
                                        ") " +
                                        "VALUES (" +
                                        "'" + strGuid + "', " +
                                        "'" + strPrjNumber.ToString + "', " +
                                        "'" + rowProjMtaSrc.Item("DATUM").ToString + "', " +
                                        "0, " +
                                        "@Nummer, " +
                                        "3, " +
                                        "'FALSE', " +
                                        "'FALSE', " +
                                        "'TRUE', " +
                                        "'TRUE', " +
                                        intVMTyp.ToString + ", " +
                                        "'FALSE', " +
                                        rowProjMtaSrc.Item("PR_INDEX").ToString + ")"
#End Region
                    ' The command reuses the open connection from the snapshot query at the top of
                    ' the method.
                    SQLCommand = New SqlCommand(Str, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@Nummer", SqlText(rowProjMtaSrc.Item("MA_NUMMER")))
                    SQLCommand.ExecuteNonQuery()
                End If
            Next
            For Each rowProjFmSrc As DataRow In resultProjFms.Tables(0).Rows
                ' Direct casts. A DBNull FM_INDEX or PR_INDEX ends the loop in the outer Catch.
                Dim intFM_Index As Integer = rowProjFmSrc.Item("FM_INDEX")
                Dim tmpStdPrjIndex As Integer = rowProjFmSrc.Item("PR_INDEX")
                ' Vehicle and machine duplicates are matched by FM_Index and Datum only. The same
                ' resource on the same date under a different standard project also counts as
                ' present.
                Dim rowsExisting() As DataRow = dsPrjFirestRscData.Tables(0).Select("FM_Index = " & intFM_Index.ToString & " AND Datum = '" & rowProjFmSrc.Item("DATUM").ToString & "'")
                If rowsExisting.Length = 0 Then ' wenn mta im import nicht im sql existiert wird auch neuer rec in sql angelegt, nach ev. bestehende sql datem kümmern wir uns nicht

                    Dim boolGültig As Boolean = False
                    Dim intVMTyp = 0
                    ' The resource type comes from which index range FM_Index falls into. An index
                    ' outside both ranges leaves boolGültig False, so that row is not imported.
                    If intFM_Index >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) And intFM_Index <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then
                        Dim objFz As DataObjectFahrzeugMaschine = AppSettings.Fahrzeuge.Find(Function(item) item.FM_Index = intFM_Index)
                        ' Even inside a range, the row is written only when the resource exists in
                        ' the cache. ImportFahrzeugeGeräte therefore has to run first for newly
                        ' imported vehicles and machines to be included.
                        If Not IsNothing(objFz) Then
                            boolGültig = True
                        End If
                        intVMTyp = ResourceTyp.Fahrzeug
                    ElseIf intFM_Index >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) And intFM_Index <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then
                        Dim objMa As DataObjectFahrzeugMaschine = AppSettings.Maschinen.Find(Function(item) item.FM_Index = intFM_Index)
                        If Not IsNothing(objMa) Then
                            boolGültig = True
                        End If
                        intVMTyp = ResourceTyp.Maschine
                    End If

                    If boolGültig Then
                        Dim ProjDtaStdGuid As Guid = Guid.NewGuid
                        Dim strDtaStdGuid = ProjDtaStdGuid.ToString
                        Dim strPrjNumber = 99999999

                        ' Unlike employee rows, these keep the source DAUER and store the resource
                        ' in FM_Index with an empty Nummer. VM and NM are still both TRUE.
                        Dim strSQLPrjDtaStd As String = "INSERT INTO Plan_Projektdaten " +
                                                        "(" +
                                                        "GUID, " +
                                                        "PrjNr, " +
                                                        "Datum, " +
                                                        "FM_Index, " +
                                                        "Nummer, " +
                                                        "Dauer, " +
                                                        "BL, " +
                                                        "TL, " +
                                                        "VM, " +
                                                        "NM, " +
                                                        "Typ, " +
                                                        "Reparatur, " +
                                                        "StdPrjIndex" +
                                                        ") " +
                                                        "VALUES (" +
                                                        "'" + strDtaStdGuid + "', " +
                                                        "'" + strPrjNumber.ToString + "', " +
                                                        "'" + rowProjFmSrc.Item("DATUM").ToString + "', " +
                                                        intFM_Index.ToString + ", " +
                                                        "'', " +
                                                        rowProjFmSrc.Item("DAUER").ToString + ", " +
                                                        "'FALSE', " +
                                                        "'FALSE', " +
                                                        "'TRUE', " +
                                                        "'TRUE', " +
                                                        intVMTyp.ToString + ", " +
                                                        "'FALSE', " +
                                                        tmpStdPrjIndex.ToString + (")")
                        SQLCommand = New SqlCommand(strSQLPrjDtaStd, SQLConn)
                        SQLCommand.ExecuteNonQuery()
                    End If
                End If
            Next
            If SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            SQLConn = Nothing
            ' Reached only when every insert succeeded. Errors after this point's Try start are
            ' shown by CdMsgBox and yield False.
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try


    End Function

    ''' <summary>
    ''' Imports vehicles and machines from the Access source into Plan_Fahrzeuge_Maschinen. FM_Index
    ''' is kept, and rows whose index already exists in the matching cache are skipped. Without the
    ''' Jet provider nothing is read or inserted, and the method only reloads both caches and
    ''' returns True.
    ''' </summary>
    Public Shared Function ImportFahrzeugeGeräte(pbolProviderJET As Boolean) As Boolean
        Dim SQLConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        Try
            _ImportListFahrzeugeMaschinen = New Generic.List(Of String)

            Dim ConnectionString As String = String.Empty
            Dim result As New DataSet
            If pbolProviderJET Then
                ConnectionString = ConnectionstringJET + _DataBaseJet
                Dim conn As New OleDbConnection(ConnectionString)
                Dim SQLCommand As New OleDbCommand("SELECT * FROM Fahrzeuge_Maschinen WHERE Anzeigen = -1", conn)
                Dim da As New OleDbDataAdapter

                conn.Open()
                da.SelectCommand = SQLCommand
                da.Fill(result)
                conn.Close()
                conn = Nothing

                For Each row As DataRow In result.Tables(0).Rows
                    Dim blnInDB As Boolean = False
                    ' Which cache to search depends on the index range. An index that lies in
                    ' neither range is never found and is therefore inserted.
                    If row.Item("FM_Index") >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) AndAlso row.Item("FM_Index") <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then
                        For Each FZ In AppSettings.Fahrzeuge
                            If FZ.FM_Index = row.Item("FM_Index") Then
                                blnInDB = True
                                Exit For
                            End If
                        Next
                    ElseIf row.Item("FM_Index") >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) AndAlso row.Item("FM_Index") <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then
                        For Each MA In AppSettings.Maschinen
                            If MA.FM_Index = row.Item("FM_Index") Then
                                blnInDB = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not blnInDB Then
                        ' FM_Index is copied as the key and every new row is marked Anzeigen
                        ' 'true'. The range of FM_Index later decides whether a row is a vehicle
                        ' or a machine.
                        Dim SQLStr As String = "INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Bezeichnung, Anzeigen) VALUES (" & row.Item("FM_Index").ToString & ", @Bezeichnung, 'true')"
                        If SQLConn.State <> ConnectionState.Open Then
                            SQLConn.Open()
                        End If
                        Dim SQLCommand2 As New SqlCommand(SQLStr, SQLConn)
                        SQLCommand2.Parameters.AddWithValue("@Bezeichnung", SqlText(row.Item("Bezeichnung")))
                        SQLCommand2.ExecuteNonQuery()
                        ' Source rows added earlier in this loop are not in the caches. A repeated
                        ' FM_Index in the source is inserted again.
                        _ImportListFahrzeugeMaschinen.Add(row.Item("Bezeichnung"))
                    End If
                Next
            End If

            If SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            SQLConn = Nothing

            ' Both caches are reloaded from the one table. The Boolean selects vehicles (True) or
            ' machines (False).
            AppSettings.Fahrzeuge = ProjektData.GetDataFahrzeugeMaschinen(True, True)
            AppSettings.Maschinen = ProjektData.GetDataFahrzeugeMaschinen(False, True)
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Imports each project in pProjekte whose PrjNr is not yet in Plan_BZP_Projekte, together with
    ''' all of its employee and resource planning rows from the source. The planning rows are
    ''' matched to the project through the project object's Index. Every element of the list is
    ''' processed, whatever its IsSelected value. The method returns True on success. On any
    ''' exception it closes open connections, shows the error and returns False.
    ''' </summary>
    Public Shared Function ImportProjekt(pbolProviderJET As Boolean, pProjekte As Generic.List(Of DataObjects.DataObjectProjekt)) As Boolean

        Dim strConnectionJET As String = String.Empty
        Dim SQLConn As SqlConnection = Nothing
        Dim dbconnectionJET As OleDbConnection = Nothing
        Try
            _ImportListProjekte = New Generic.List(Of String)
            ' Both counters start at 0 and are increased once for each inserted planning row.
            _ImportTagesplanungMitarbeiter = 0
            _ImportTagesplanungFahrzeugeMaschinen = 0

            SQLConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim SQLCommand As New SqlCommand("SELECT * FROM Plan_BZP_Projekte", SQLConn)
            Dim da As New SqlDataAdapter

            ' Existing target projects are loaded once. Projects inserted during this call are not
            ' added to the snapshot.
            Dim ProjektRecordset As New DataSet
            Dim ProjektMitarbeiter As New DataSet
            Dim ProjektFahrzeugeMaschinen As New DataSet
            SQLConn.Open()
            da.SelectCommand = SQLCommand
            da.Fill(ProjektRecordset)
            If pbolProviderJET Then
                ' Unlike the standard-project import, there is no date or index filter here. All
                ' planning rows are loaded and later picked out by PR_Index for each project.
                Dim strAccessProjMta As String = "SELECT Mitarbeiter.MA_Nummer, Projekte.Reparatur, " +
                                                 "Planung_Mitarbeiter.* " +
                                                 "FROM ((Planung_Mitarbeiter INNER JOIN Mitarbeiter ON Planung_Mitarbeiter.MA_Index = Mitarbeiter.MA_Index) " +
                                                 "INNER JOIN Projekte ON Planung_Mitarbeiter.PR_Index = Projekte.PR_Index)"
                Dim strAccessProjFms As String = "SELECT Planung_FM.*, Projekte.PR_Nummer, Projekte.Reparatur " +
                                                 "FROM Planung_FM INNER JOIN Projekte ON Planung_FM.PR_Index = Projekte.PR_Index"

                ' Uses the shared DataBaseJet path. The same connection serves both source
                ' queries.
                strConnectionJET = ConnectionstringJET + _DataBaseJet
                dbconnectionJET = New OleDbConnection(strConnectionJET)
                dbconnectionJET.Open()
                Dim SQLCommandProjMtaJET As New OleDbCommand(strAccessProjMta, dbconnectionJET)
                Dim SQLCommandProjFmJET As New OleDbCommand(strAccessProjFms, dbconnectionJET)
                Dim daProjMtaJET As New OleDbDataAdapter
                Dim daProjFmJET As New OleDbDataAdapter

                daProjMtaJET.SelectCommand = SQLCommandProjMtaJET
                daProjMtaJET.Fill(ProjektMitarbeiter)
                daProjFmJET.SelectCommand = SQLCommandProjFmJET
                daProjFmJET.Fill(ProjektFahrzeugeMaschinen)
                dbconnectionJET.Close()
                dbconnectionJET = Nothing
            Else
                Dim strSqlProjMta As String = "SELECT Plan_Mitarbeiter.MA_Nummer, Plan_Projekte.Reparatur, " +
                                              "Plan_Planung_Mitarbeiter.* " +
                                              "FROM ((Plan_Planung_Mitarbeiter INNER JOIN Plan_Mitarbeiter ON Plan_Planung_Mitarbeiter.MA_Index = Plan_Mitarbeiter.MA_Index) " +
                                              "INNER JOIN Plan_Projekte ON Plan_Planung_Mitarbeiter.PR_Index = Plan_Projekte.PR_Index)"
                Dim strSqlProjFms As String = "SELECT Plan_Planung_FM.*, Plan_Projekte.PR_Nummer, Plan_Projekte.Reparatur " +
                                              "FROM Plan_Planung_FM INNER JOIN Plan_Projekte ON Plan_Planung_FM.PR_Index = Plan_Projekte.PR_Index"

                ' A second connection to the same database, used only for reading the Plan_ source
                ' tables while SQLConn stays open for writing.
                Dim SQLConnSQL As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                SQLConnSQL.Open()
                Dim SQLCommandProjMtaSQL As New SqlCommand(strSqlProjMta, SQLConnSQL)
                Dim SQLCommandProjFmSQL As New SqlCommand(strSqlProjFms, SQLConnSQL)
                Dim daProjMtaSQL As New SqlDataAdapter
                Dim daProjFmSQL As New SqlDataAdapter

                daProjMtaSQL.SelectCommand = SQLCommandProjMtaSQL
                daProjMtaSQL.Fill(ProjektMitarbeiter)

                daProjFmSQL.SelectCommand = SQLCommandProjFmSQL
                daProjFmSQL.Fill(ProjektFahrzeugeMaschinen)
                SQLConnSQL.Close()
                SQLConnSQL = Nothing
            End If

            For Each FS_Projekt In pProjekte
                ' Single quotes are doubled for the DataTable filter syntax. For example, PrjNr
                ' O'Brien becomes 'O''Brien', so the lookup does not break.
                Dim rowFound() As DataRow = ProjektRecordset.Tables(0).Select("PrjNr = '" & Replace(FS_Projekt.PrjNr, "'", "''") & "'")
                If rowFound.Length = 0 Then
                    Dim intIndex As Integer = FS_Projekt.Index
                    ' The name is bound twice, as both the title and the search term. Reparatur is
                    ' written as Boolean text such as 'True' or 'False'.
                    Dim SQLStr As String = "INSERT INTO Plan_BZP_Projekte (PrjNr, PrjBezeichnung, Suchbegriff, Aktiviert, Reparatur) VALUES (@PrjNr, @PrjBezeichnung, @PrjBezeichnung, 'True', '" & FS_Projekt.Reparatur.ToString & "')"
                    SQLCommand = New SqlCommand(SQLStr, SQLConn)
                    SQLCommand.Parameters.AddWithValue("@PrjNr", SqlText(FS_Projekt.PrjNr))
                    SQLCommand.Parameters.AddWithValue("@PrjBezeichnung", SqlText(FS_Projekt.PrjBezeichnung))
                    SQLCommand.ExecuteNonQuery()
                    _ImportListProjekte.Add(FS_Projekt.PrjNr & " (" & FS_Projekt.PrjBezeichnung & ")")

                    ' Planning rows are found through the source PR_Index held in
                    ' FS_Projekt.Index, not through PrjNr.
                    rowFound = ProjektMitarbeiter.Tables(0).Select("PR_Index = " & intIndex.ToString)
                    If rowFound.Length > 0 Then
                        For Each rowProjMta As DataRow In rowFound
                            Dim ProjMtaGuid As Guid = Guid.NewGuid
                            Dim strGuid = ProjMtaGuid.ToString
                            ' These conversions come from a helper class. Datum is Date?, so a
                            ' missing date becomes a SQL NULL below and not an error.
                            Dim strMANr As String = Common.VB.Classes.DataAccess.CStr(rowProjMta.Item("MA_Nummer"))
                            Dim blnReparatur As Boolean = Common.VB.Classes.DataAccess.CBool(rowProjMta.Item("Reparatur"))
                            Dim intDauer = Common.VB.Classes.DataAccess.CInt(rowProjMta.Item("Dauer"))
                            Dim datDatum As Date? = Common.VB.Classes.DataAccess.CDate(rowProjMta.Item("Datum"))
                            Dim blnBL As Boolean = Common.VB.Classes.DataAccess.CBool(rowProjMta.Item("Bau_Leiter"))
                            Dim blnTL As Boolean = Common.VB.Classes.DataAccess.CBool(rowProjMta.Item("Techn_Leiter"))
                            Dim blnVM As Boolean = False
                            Dim blnNM As Boolean = False
                            Dim intVMTyp As Integer = 0

                            ' The source duration code sets the halves of the day. 1 sets VM only,
                            ' 2 sets NM only, 3 sets both, and any other value leaves both False.
                            ' For example, a Dauer of 2 is stored as VM False and NM True.
                            Select Case intDauer
                                Case 1
                                    blnVM = 1
                                Case 2
                                    blnNM = 1
                                Case 3
                                    blnVM = 1
                                    blnNM = 1
                            End Select
                            ' This source number is stored as "9999" in the target.
                            If strMANr = "99999999" Then
                                strMANr = "9999"
                            End If
                            ' Typ is 0 for employee rows, and FM_Index is 0. BL and TL carry the
                            ' source leader flags. The date goes in as its ToString text inside
                            ' quotes, while PrjNr and Nummer are bound as parameters.
                            SQLStr = "INSERT INTO Plan_Projektdaten " +
                                     "(" +
                                     "GUID, " +
                                     "PrjNr, " +
                                     "Datum, " +
                                     "FM_Index, " +
                                     "Nummer, " +
                                     "Dauer, " +
                                     "BL, " +
                                     "TL, " +
                                     "VM, " +
                                     "NM, " +
                                     "Typ, " +
                                     "BZPGUID, " +
                                     "Bezeichnung, " +
                                     "Reparatur" +
                                     ") " +
                                     "VALUES (" +
                                     "'" + strGuid + "', " +
                                     "@PrjNr, " +
                                     If(datDatum.HasValue, "'" + datDatum.Value.ToString + "'", "NULL") + ", " +
                                     "0, " +
                                     "@Nummer, " +
                                     intDauer.ToString + ", " +
                                     "'" + blnBL.ToString + "', " +
                                     "'" + blnTL.ToString + "', " +
                                     "'" + blnVM.ToString + "', " +
                                     "'" + blnNM.ToString + "', " +
                                     intVMTyp.ToString + ", " +
                                     "'" + "" + "', " +
                                     "'" + "" + "', " +
                                     "'" + blnReparatur.ToString + "'" +
                                     ")"

                            SQLCommand = New SqlCommand(SQLStr, SQLConn)
                            SQLCommand.Parameters.AddWithValue("@PrjNr", SqlText(FS_Projekt.PrjNr))
                            SQLCommand.Parameters.AddWithValue("@Nummer", SqlText(strMANr))
                            SQLCommand.ExecuteNonQuery()
                            _ImportTagesplanungMitarbeiter += 1
                        Next
                    End If
                    ' The resource planning for the same project is looked up separately and
                    ' inserted after the employee rows.
                    rowFound = ProjektFahrzeugeMaschinen.Tables(0).Select("PR_Index = " & intIndex.ToString)
                    If rowFound.Length > 0 Then
                        For Each rowProjFm As DataRow In rowFound
                            Dim ProjFmGuid As Guid = Guid.NewGuid
                            Dim strGuid = ProjFmGuid.ToString
                            Dim blnReparatur As Boolean = Common.VB.Classes.DataAccess.CBool(rowProjFm.Item("Reparatur"))
                            Dim intDauer = Common.VB.Classes.DataAccess.CInt(rowProjFm.Item("Dauer"))
                            Dim intFM_Index As Integer = Common.VB.Classes.DataAccess.CInt(rowProjFm.Item("FM_Index"))
                            Dim datDatum As Date? = Common.VB.Classes.DataAccess.CDate(rowProjFm.Item("Datum"))
                            Dim blnVM As Boolean = False
                            Dim blnNM As Boolean = False
                            Dim intVMTyp As Integer = 0
                            ' The resource type comes from the FM_Index range. An index outside
                            ' both ranges keeps Typ 0, and unlike the standard-project import the
                            ' row is still inserted.
                            Select Case intFM_Index
                                Case PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) To PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug)
                                    intVMTyp = ResourceTyp.Fahrzeug
                                Case PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) To PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine)
                                    intVMTyp = ResourceTyp.Maschine
                            End Select

                            ' The same duration mapping as for employees. 1 sets VM, 2 sets NM, 3
                            ' sets both.
                            Select Case intDauer
                                Case 1
                                    blnVM = 1
                                Case 2
                                    blnNM = 1
                                Case 3
                                    blnVM = 1
                                    blnNM = 1
                            End Select
                            ' Resource rows store FM_Index with an empty Nummer and leader flags
                            ' false. Otherwise they have the same column layout as the employee
                            ' rows.
                            SQLStr = "INSERT INTO Plan_Projektdaten " +
                                     "(" +
                                     "GUID, " +
                                     "PrjNr, " +
                                     "Datum, " +
                                     "FM_Index, " +
                                     "Nummer, " +
                                     "Dauer, " +
                                     "BL, " +
                                     "TL, " +
                                     "VM, " +
                                     "NM, " +
                                     "Typ, " +
                                     "BZPGUID, " +
                                     "Bezeichnung, " +
                                     "Reparatur" +
                                     ") " +
                                     "VALUES (" +
                                     "'" + strGuid + "', " +
                                     "@PrjNr, " +
                                     If(datDatum.HasValue, "'" + datDatum.Value.ToString + "'", "NULL") + ", " +
                                     intFM_Index.ToString + ", " +
                                     "'" + "" + "', " +
                                     intDauer.ToString + ", " +
                                     "'" + "false" + "', " +
                                     "'" + "false" + "', " +
                                     "'" + blnVM.ToString + "', " +
                                     "'" + blnNM.ToString + "', " +
                                     intVMTyp.ToString + ", " +
                                     "'" + "" + "', " +
                                     "'" + "" + "', " +
                                     "'" + blnReparatur.ToString + "'" +
                                     ")"

                            SQLCommand = New SqlCommand(SQLStr, SQLConn)
                            SQLCommand.Parameters.AddWithValue("@PrjNr", SqlText(FS_Projekt.PrjNr))
                            SQLCommand.ExecuteNonQuery()
                            _ImportTagesplanungFahrzeugeMaschinen += 1
                        Next
                    End If

                End If
            Next
            ' Reached only after every project is processed. There is no transaction, so an error
            ' midway leaves the projects and rows inserted so far in place.
            SQLConn.Close()
            SQLConn = Nothing
            Return True
        Catch ex As Exception
            ' SQLConn may still be Nothing if the failure happened while creating it, hence the
            ' IsNothing check before reading State.
            If Not IsNothing(SQLConn) AndAlso SQLConn.State = ConnectionState.Open Then
                SQLConn.Close()
            End If
            ' Closes the Access connection if the failure happened while it was reading source
            ' data.
            If Not IsNothing(dbconnectionJET) AndAlso dbconnectionJET.State = ConnectionState.Open Then
                dbconnectionJET.Close()
            End If
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    Private Shared Sub AddMitarbeiterParameter(pCommand As SqlCommand, pRow As DataRow)
        pCommand.Parameters.AddWithValue("@Nummer", SqlText(pRow.Item("MA_Nummer")))
        pCommand.Parameters.AddWithValue("@Name1", pRow.Item("Bezeichnung").ToString.Trim)
        pCommand.Parameters.AddWithValue("@Strasse", SqlText(pRow.Item("Strasse")))
        pCommand.Parameters.AddWithValue("@PLZ1", SqlText(pRow.Item("PLZ")))
        pCommand.Parameters.AddWithValue("@Ort", SqlText(pRow.Item("Ort")))
        pCommand.Parameters.AddWithValue("@Telefon1", SqlText(pRow.Item("Telefon")))
        ' The birth date is bound as text. A DBNull becomes an empty string, and other values use
        ' CStr's current-culture date format.
        pCommand.Parameters.AddWithValue("@Geburtstag", SqlText(pRow.Item("Geb_Datum")))
    End Sub

    ''' <summary>
    ''' Converts a database value to a String for parameters and checks. DBNull becomes an empty
    ''' string, and every other value goes through CStr. A Nothing argument also yields CStr's
    ''' result for Nothing.
    ''' </summary>
    Private Shared Function SqlText(pValue As Object) As String
        If IsDBNull(pValue) Then
            Return String.Empty
        End If
        Return CStr(pValue)
    End Function

End Class
