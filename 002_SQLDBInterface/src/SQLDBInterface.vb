' Checks and migrates the schema of the SQL Server database reached through the shared
' ConnectionString, then repairs existing data to match. CheckDatabase is the entry point. It
' loads the expected definitions from TableDefinitions and lets CheckTables create missing tables
' and add missing columns. It then lets CheckStructures compare column sizes, and finally hands
' the collected actions to UpdateDatabaseTables. The two checkers do not migrate data themselves;
' they append UpdateAktion values to the shared _UpdateAktionen list, which CheckDatabase drains
' and clears after a successful pass. Most steps report failure through the shared _HasError and
' _ErrorInfoText fields instead of throwing, so callers read those after a call.
Imports System.Data.Sql
Imports System.Data.SqlClient

''' <summary>
''' All members are Shared, so the class holds one connection string, one error state and one action
''' queue for the whole process, and every caller shares them.
''' </summary>
Public Class SQLDBInterface

#Region "Private und Public Member"

    ''' <summary>
    ''' Read by each helper that opens a connection to create a fresh SqlConnection; it must be set
    ''' through ConnectionString before CheckDatabase runs.
    ''' </summary>
    Private Shared _ConnectionString As String

    ''' <summary>
    ''' Some helpers append to this text while others replace it, so after a pass it may hold only
    ''' the latest message.
    ''' </summary>
    Private Shared _ErrorInfoText As String

    ''' <summary>
    ''' Set by failing steps and reset only at the start of CheckDatabase; CheckTables also reads it
    ''' so that the view message is written only once per pass.
    ''' </summary>
    Private Shared _HasError As Boolean

    ''' <summary>
    ''' Inclusive range of FahrzeugeMaschinen numbers that are stored as vehicles
    ''' (ResourceTyp.Fahrzeug) when UpdateReferenzBauphaseProjektdaten generates bookings.
    ''' </summary>
    Private Const Fahrzeuge_Index_Min As Integer = 5000
    Private Const Fahrzeuge_Index_Max As Integer = 5999

    ''' <summary>
    ''' Inclusive range for machines (ResourceTyp.Maschine); a positive number outside both ranges
    ''' keeps Typ 0, the Mitarbeiter value.
    ''' </summary>
    Private Const Maschinen_Index_Min As Integer = 6000
    Private Const Maschinen_Index_Max As Integer = 9999
    '(optionale) Protokolldatei
    Private Const PROTOKOLL_aktiv As Boolean = False
    ''' <summary>
    ''' Staff number written when a construction phase lists no staff; ConvertNummer keeps this
    ''' entry unchanged even if no staff record carries this number.
    ''' </summary>
    Private Const RESOURCE_MITARBEITER_DUMMY As String = "9999"

    ''' <summary>
    ''' Pending data migrations, run in insertion order. The list is not deduplicated, so an action
    ''' queued by both checkers runs twice.
    ''' </summary>
    Private Shared _UpdateAktionen As New List(Of UpdateAktion)

    ''' <summary>
    ''' The values are written as integers into the Typ column of Plan_Projektdaten.
    ''' </summary>
    Private Enum ResourceTyp As Integer
        Mitarbeiter = 0
        Fahrzeug = 1
        Maschine = 2
    End Enum

    ''' <summary>
    ''' Each value selects one handler in UpdateDatabaseTables; the numbers are only used for that
    ''' selection.
    ''' </summary>
    Private Enum UpdateAktion As Integer
        BauphasenBZPGUID = 1
        LohnartReihenfolge = 2
        ProjekteKundenNr = 3
        FahrzeugeMaschinenNummer = 4
        FahrzeugeMaschinenDefekt = 5
        BauphasenMitarbeiterNachkalk = 6
        ProjekteAktiviert = 7
        ProjekteBeginnEnde = 8
    End Enum

    ''' <summary>
    ''' Plain setter with no validation; each new SqlConnection uses the value as it stands.
    ''' </summary>
    Public Shared Property ConnectionString As String
        Get
            Return _ConnectionString
        End Get
        Set
            _ConnectionString = Value
        End Set
    End Property
    Public Shared ReadOnly Property ErrorInfoText As String
        Get
            Return _ErrorInfoText
        End Get
    End Property


    ''' <summary>
    ''' Reflects the last CheckDatabase pass, including failures in update handlers, which still let
    ''' CheckDatabase return True.
    ''' </summary>
    Public Shared ReadOnly Property HasError As Boolean
        Get
            Return _HasError
        End Get
    End Property
#End Region
#Region "Public Methods"

    ''' <summary>
    ''' CheckDatabase überprüft die Datenbank auf fehlerhafte Tabellenstrukturen
    ''' </summary>
    ''' <param name="pstrErrorText">Gibt die Fehlermeldung, falls vorhanden aus.</param>
    ''' <returns></returns>
    ''' <remarks>Für spätere Erweiterungen kann die jeweils neueste DB-Version und das dazugehörige zuständige Update in 
    ''' Constants des Interfaces hinterlegt werden,
    ''' so dass anschliesend beim Öffnen der DB (hier: CheckDatabase) entsprechende Prüfungen nur auf Files und Inhalt der 
    ''' SQL-Datei vorgenommen werden müssen, die den Strukturen / Settings der db version nicht genügen.</remarks>
    Public Shared Function CheckDatabase(Optional ByRef pstrErrorText As String = "") As Boolean
        ' Only CheckTables or CheckStructures returning False makes the result False; a failing
        ' update handler sets _HasError but leaves this True.
        Dim bolReturn As Boolean = True
        ' Resetting both fields here makes the error state belong to one pass, because the helpers
        ' only set the flag and never clear it.
        _HasError = False
        _ErrorInfoText = ""
        ' CheckTables must run first because it creates missing tables and columns, so
        ' CheckStructures then reads a complete schema. If either check returns False, no update
        ' action runs, and anything already queued stays in the list for the next call.
        Try
            'Tabellennamen, Struktur und enthaltene Felder festlegen
            TableDefinitions.SetTableDefinitions()
            'Tabellen prüfen
            If CheckTables() Then
                'zusätzlich auf Strukturen prüfen
                If CheckStructures() Then
                    ' These two are queued on every successful call; the queue is emptied once it ran.
                    _UpdateAktionen.Add(UpdateAktion.ProjekteAktiviert)
                    _UpdateAktionen.Add(UpdateAktion.ProjekteBeginnEnde)
                    ' Actions run in the order they were queued: the column-related fixes found by
                    ' the checks first, then the two project updates.
                    If _UpdateAktionen.Count > 0 Then UpdateDatabaseTables(_UpdateAktionen)
                    _UpdateAktionen.Clear()
                Else
                    bolReturn = False
                End If
            Else
                bolReturn = False
            End If

            If _HasError Then
                ' The ByRef text is only filled when an error occurred, so on success the caller's
                ' previous value stays; the exception path below does not fill it at all.
                pstrErrorText = _ErrorInfoText
            End If
            Return bolReturn

        Catch ex As Exception
            _HasError = True
            ' Overwrites any text collected earlier in the pass.
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: CheckDatabase)"
            Return False
        End Try
    End Function


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' CheckStructures   функции проверки структур данных в контрольной  SQL  базе данных
    ''' </summary>
    ''' <returns> </returns>
    ''' <remarks></remarks>
    Private Shared Function CheckStructures() As Boolean
        ' Reads column metadata for three known table names through GetSchemaTable and queues a
        ' migration when a column still has its old size. For the projects and construction-phase
        ' tables the queued action widens the column, so after a successful run the size no longer
        ' matches and the action is not queued again.
        Dim strErrorFeld As String = String.Empty
        Try
            Dim conn As New SqlConnection(_ConnectionString)
            conn.Open()


            For Each tbl As TableDefinitions.Table In TableDefinitions.Tables
                Dim tblName As String = tbl.Name
                ' Table names are compared upper-cased, so the casing in the definitions does not
                ' matter here.
                If tblName.ToUpper = "PLAN_BZP_PROJEKTE" Then
                    Dim cmd As New SqlCommand("SELECT * FROM " & tblName, conn)
                    Dim rdr As SqlDataReader = cmd.ExecuteReader()
                    ' The reader is only used for its schema; each schema row describes one
                    ' column, with ColumnName holding its name and ColumnSize its maximum length.
                    Dim schemaTable As DataTable = rdr.GetSchemaTable()
                    For Each row As DataRow In schemaTable.Rows
                        Dim FieldName As String = DBCast.CStr(row("ColumnName"))
                        Dim FieldSize As Integer = DBCast.CInt(row("ColumnSize"))
                        ' Example: KundenNr as varchar(7) reports 7 and queues ProjekteKundenNr;
                        ' once it has become varchar(10) the test fails and nothing is queued.
                        If FieldName.ToUpper = "KUNDENNR" And FieldSize = 7 Then
                            _UpdateAktionen.Add(UpdateAktion.ProjekteKundenNr)
                            Exit For
                        End If
                    Next
                    ' Closing the reader frees the connection for the next table's command,
                    ' because by default a connection allows only one open reader at a time.
                    rdr.Close()
                End If
                If tblName.ToUpper = "PLAN_BZP_BAUPHASEN" Then
                    Dim cmd As New SqlCommand("SELECT * FROM " & tblName, conn)
                    Dim rdr As SqlDataReader = cmd.ExecuteReader()
                    Dim schemaTable As DataTable = rdr.GetSchemaTable()
                    For Each row As DataRow In schemaTable.Rows
                        Dim FieldName As String = DBCast.CStr(row("ColumnName"))
                        Dim FieldSize As Integer = DBCast.CInt(row("ColumnSize"))
                        If FieldName.ToUpper = "MITARBEITERNACHKALK" And FieldSize = 100 Then
                            _UpdateAktionen.Add(UpdateAktion.BauphasenMitarbeiterNachkalk)
                            Exit For
                        End If
                    Next
                    rdr.Close()
                End If
                If tblName.ToUpper = "TEST1" Then
                    Dim cmd As New SqlCommand("SELECT * FROM " & tblName, conn)
                    Dim rdr As SqlDataReader = cmd.ExecuteReader()
                    Dim schemaTable As DataTable = rdr.GetSchemaTable()
                    For Each row As DataRow In schemaTable.Rows
                        Dim FieldName As String = DBCast.CStr(row("ColumnName"))
                        Dim FieldSize As Integer = DBCast.CInt(row("ColumnSize"))
                        If FieldName.ToUpper = "FELDA" And FieldSize = 10 Then
                            _UpdateAktionen.Add(UpdateAktion.FahrzeugeMaschinenNummer)
                            Exit For
                        End If
                    Next
                    rdr.Close()
                End If
            Next

            If conn.State = ConnectionState.Open Then conn.Close()
            ' True does not depend on how many actions were queued; only an exception yields
            ' False.
            Return True
        Catch ex As Exception
            _HasError = True
            ' Appends rather than replaces, so a message from CheckTables in the same pass is
            ' kept.
            _ErrorInfoText = _ErrorInfoText & ex.Message & "   (Modul: CheckStructures)" & vbNewLine
            strErrorFeld = strErrorFeld & ex.Message & vbNewLine
            Return False
        Finally


        End Try

    End Function

    ''' <summary>
    ''' CheckTables überprüft das Vorhandensein der Tabellen und Felder
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Shared Function CheckTables() As Boolean
        ' Stays True unless a view lacks a defined field or the outer block fails; tables that
        ' were created or extended still count as success.
        Dim bolReturn As Boolean = True
        Dim strErrorFeld As String = String.Empty

        Try
            Dim strSQL As String
            Dim strTableName As String
            ' Holds the views whose names match defined tables, each with the source text that
            ' follows FROM in its definition; the list is empty if the lookup failed.
            Dim lisViews As List(Of ViewInfo) = GetViewsFromDatabase()


            If lisViews.Count > 0 Then
                strErrorFeld = strErrorFeld & "Views: " & vbNewLine
                For Each V As ViewInfo In lisViews
                    strErrorFeld = strErrorFeld & V.Name & " (" & V.Database & ")" & vbNewLine
                Next
            End If
            If strErrorFeld = String.Empty Then strErrorFeld = strErrorFeld & "keine Views..." & vbNewLine

            strSQL = ""
            Dim conn As New SqlConnection(_ConnectionString)
            conn.Open()
            For Each tbl As TableDefinitions.Table In TableDefinitions.Tables
                strTableName = tbl.Name
                strErrorFeld = strErrorFeld & "prüfe Tabelle: " & strTableName & vbNewLine

                Dim bolIsView As Boolean = False

                Dim View As ViewInfo = lisViews.Find(Function(fc) fc.Name = strTableName)
                If Not IsNothing(View) Then
                    bolIsView = True
                End If

                strErrorFeld = strErrorFeld & Space(5) & " View:" & If(bolIsView = False, "false", "true") & vbNewLine

                ' top(1) fetches the column list with at most one row. That row, if present, also
                ' shows whether the table is empty, which decides NOT NULL below. A missing table
                ' raises SqlException 208 here, and the inner Catch handles it.
                strSQL = "select top(1) * from " & strTableName
                Dim adp As New SqlDataAdapter(strSQL, conn)
                Dim ds As New DataSet
                Try
                    adp.Fill(ds)
                    Dim cols As DataColumnCollection = ds.Tables(0).Columns
                    strErrorFeld = strErrorFeld & Space(5) & "Anzahl Felder: " & tbl.Fields.Count.ToString & vbNewLine
                    'Prüfung: alle in der Def angegebenen Felder müssen existieren
                    For Each fld As TableDefinitions.Field In tbl.Fields
                        ' Only columns missing from the table are acted on; extra columns in the
                        ' table are left alone.
                        If cols.IndexOf(fld.Name) < 0 Then                    'Feld existiert nicht in der Tabelle
                            If bolIsView Then
                                ' For a view, the statement re-creates it over the source recorded
                                ' by GetViewsFromDatabase, so SELECT * picks up the columns that
                                ' source has gained.
                                strSQL = $"ALTER VIEW {strTableName} AS SELECT * FROM {View.Database}"
                                strErrorFeld = strErrorFeld & "SQL: " & strSQL & vbNewLine
                                If Not _HasError Then
                                    bolReturn = False
                                    _HasError = True
                                    _ErrorInfoText = "Diese Datenbank nutzt Daten (sog. Views) aus einer anderen Datenbank (Mandanten) und muß aktualisiert werden." & vbNewLine & "Sobald die Prüfung abgeschlossen ist beenden Sie das Programm, starten es neu und wählen den/die anderen Mandanten damit in der Hauptdatenbank die Datenprüfung vorgenommen wird."
                                End If
                            Else
                                ' Builds for example ALTER TABLE Nachka_Lohnarten ADD Reihenfolge
                                ' int when Typ is int, then appends IDENTITY(1,1), NOT NULL and
                                ' DEFAULT as the field definition asks.
                                strSQL = "ALTER TABLE " & strTableName & " ADD " & fld.Name & " " & fld.Typ
                                If fld.Identity Then strSQL = strSQL & " IDENTITY(1,1)"
                                ' NOT NULL is only added when the table has no rows, because SQL
                                ' Server refuses to add a NOT NULL column without a default to a
                                ' populated table. A populated table therefore gets a nullable
                                ' column, which some update actions then fill.
                                If ds.Tables(0).Rows.Count = 0 AndAlso
                                   fld.Null = False Then strSQL = strSQL & " NOT NULL"
                                ' DefaultValue is appended as literal SQL text, so a string
                                ' default must already carry its quotes.
                                If Not IsNothing(fld.DefaultValue) Then strSQL = strSQL & " DEFAULT " & fld.DefaultValue
                            End If
                            Dim comm As New SqlCommand(strSQL, conn)
                            comm.CommandType = CommandType.Text
                            ' A failing ALTER raises a SqlException, caught below. This abandons
                            ' the remaining fields of this table and moves on to the next one.
                            comm.ExecuteNonQuery()

                            ' One ALTER VIEW covers every missing field of a view, so the field
                            ' loop stops after it.
                            If bolIsView Then Exit For

                            ' Adding one of these specific columns queues the data fix-up that
                            ' fills the new, still empty column in the existing rows.
                            If strTableName = "Plan_BZP_Bauphasen" AndAlso fld.Name = "BZPGUID" Then
                                _UpdateAktionen.Add(UpdateAktion.BauphasenBZPGUID)
                            End If
                            If strTableName = "Nachka_Lohnarten" AndAlso fld.Name = "Reihenfolge" Then
                                _UpdateAktionen.Add(UpdateAktion.LohnartReihenfolge)
                            End If
                            If strTableName = "Plan_Fahrzeuge_Maschinen" AndAlso fld.Name = "Nummer" Then
                                _UpdateAktionen.Add(UpdateAktion.FahrzeugeMaschinenNummer)
                            End If
                            If strTableName = "Plan_Fahrzeuge_Maschinen" AndAlso fld.Name = "Defekt" Then
                                _UpdateAktionen.Add(UpdateAktion.FahrzeugeMaschinenDefekt)
                            End If
                        End If
                    Next
                Catch sex As SqlException
                    'Prozedur zur Behandlung der SQL-Exception ...
                    strErrorFeld = strErrorFeld & sex.Message & " (Nr.: " & sex.Number.ToString & ")" & vbNewLine
                    ' Other SQL errors are only logged into the local text, and the table is
                    ' skipped.
                    If sex.Number = 208 Then                     '208 objekt ungültig, meist tabelle oder spalte oder view
                        'Createtable:
                        Dim comm As New SqlCommand("Create Table " & strTableName & TableDefinitions.GetTableDefinition(strTableName), conn)
                        comm.CommandType = CommandType.Text
                        comm.ExecuteNonQuery()
                    End If
                End Try
            Next
            If conn.State = ConnectionState.Open Then conn.Close()
            Return bolReturn

        Catch ex As Exception
            strErrorFeld = strErrorFeld & ex.Message & vbNewLine
            _HasError = True
            _ErrorInfoText = _ErrorInfoText & ex.Message & "   (Modul: CheckTables)" & vbNewLine
            Return False
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Normalizes the semicolon-separated staff numbers in MitarbeiterNachkalk for every
    ''' construction phase without a BZPGUID, so they match SMitarb_Stammdaten.Nummer before
    ''' UpdateReferenzBauphaseProjektdaten copies them. An entry is kept if it equals the dummy
    ''' number or matches a staff number as text. Otherwise it is replaced by the staff number with
    ''' the same integer value, or dropped. Example: '007;9999;abc' with a staff record '7' becomes
    ''' '7;9999'. A NULL list becomes the dummy number.
    ''' </summary>
    Private Shared Sub ConvertNummer()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            ' All staff records are loaded once and searched in memory for each entry.
            Dim adpResource As New SqlDataAdapter($"select * from SMitarb_Stammdaten order by Nummer", connMitarbeiter)
            Dim dsResource As New DataSet
            adpResource.Fill(dsResource)

            Dim adpBPPrj As New SqlDataAdapter($"select * from Plan_BZP_Bauphasen where BZPGUID is null", connMitarbeiter)
            Dim dsBPPrj As New DataSet
            adpBPPrj.Fill(dsBPPrj)
            For r As Integer = 0 To dsBPPrj.Tables(0).Rows.Count - 1
                Dim PrjNr As String = DBCast.CStr(dsBPPrj.Tables(0).Rows(r).Item("PrjNr"))
                Dim BauphasenB As Integer = DBCast.CInt(dsBPPrj.Tables(0).Rows(r).Item("Bauphase"))
                Dim MitarbeiterNachkalk As String = ""
                If Not IsDBNull(dsBPPrj.Tables(0).Rows(r).Item("MitarbeiterNachkalk")) Then
                    Dim firstAryMitarbeiter As String() = dsBPPrj.Tables(0).Rows(r).Item("MitarbeiterNachkalk").ToString.Split(";")
                    For x As Integer = 0 To firstAryMitarbeiter.GetUpperBound(0)
                        Dim strMitarbeiter As String = ""
                        If firstAryMitarbeiter(x) = RESOURCE_MITARBEITER_DUMMY Then
                            strMitarbeiter = RESOURCE_MITARBEITER_DUMMY
                        ElseIf dsResource.Tables(0).Select("Nummer LIKE '" & firstAryMitarbeiter(x).Replace("'", "''") & "'").Count > 0 Then
                            strMitarbeiter = firstAryMitarbeiter(x)
                        Else
                            Dim intMitarbeiter As Integer
                            ' Numeric fallback: '007' and '7' parse to the same integer, so the
                            ' stored spelling of the staff number replaces the entry.
                            If Integer.TryParse(firstAryMitarbeiter(x), intMitarbeiter) Then
                                For Each row As DataRow In dsResource.Tables(0).Rows
                                    Dim intResource As Integer
                                    If Integer.TryParse(DBCast.CStr(row("Nummer")), intResource) AndAlso intMitarbeiter = intResource Then
                                        strMitarbeiter = DBCast.CStr(row.Item("Nummer"))
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        If Not String.IsNullOrEmpty(strMitarbeiter) Then MitarbeiterNachkalk = MitarbeiterNachkalk & strMitarbeiter & ";"
                    Next
                    ' Removes the separator left after the last kept entry; if nothing matched,
                    ' the column becomes an empty string, not NULL.
                    If MitarbeiterNachkalk.Length > 0 AndAlso MitarbeiterNachkalk.EndsWith(";") Then
                        MitarbeiterNachkalk = MitarbeiterNachkalk.Substring(0, MitarbeiterNachkalk.Length - 1)
                    End If
                Else
                    MitarbeiterNachkalk = RESOURCE_MITARBEITER_DUMMY
                End If
                ' Rows are matched by PrjNr and Bauphase, so every row sharing that pair receives
                ' the same list.
                Dim strSQL As String = $"UPDATE Plan_BZP_Bauphasen SET MitarbeiterNachkalk = @MitarbeiterNachkalk WHERE PrjNr = @PrjNr AND Bauphase = {BauphasenB.ToString}"
                Dim comm As New SqlCommand(strSQL, connMitarbeiter)
                comm.Parameters.AddWithValue("@MitarbeiterNachkalk", MitarbeiterNachkalk)
                comm.Parameters.AddWithValue("@PrjNr", If(PrjNr, String.Empty))
                comm.ExecuteNonQuery()
            Next
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateReferenzBauphaseProjektdaten)"
        End Try
    End Sub
    ''' <summary>
    ''' Issues CREATE DATABASE on the server named in ConnectionString. The name is bracket-quoted
    ''' with any ']' doubled, so the whole string forms one identifier, and a Nothing name becomes
    ''' an empty one. Returns False with the error fields set if the statement fails.
    ''' </summary>
    Private Shared Function CreateDatabase(pstrDBName As String, Optional pstrDBPath As String = "") As Boolean
        Try
            Dim rdr As SqlDataReader = Nothing
            Dim conn As New SqlConnection(_ConnectionString)
            Dim strSql As String
            strSql = "CREATE DATABASE [" & If(pstrDBName, String.Empty).Replace("]", "]]") & "]"

            Dim comm As New SqlCommand(strSql, conn)
            Try
                conn.Open()
                rdr = comm.ExecuteReader()
            Catch ex As Exception
                _HasError = True
                _ErrorInfoText = ex.Message & vbNewLine & "(Modul: CreateDatabase)"
                Return False
            Finally
                If Not IsNothing(rdr) Then
                    rdr.Close()
                    If conn.State = ConnectionState.Open Then conn.Close()
                End If
            End Try
            Return True

        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: CreateDatabase)"
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists the SQL Server instances found by SqlDataSourceEnumerator, as 'Server' for a default
    ''' instance or 'Server\Instance' for a named one. The result depends on what answers on the
    ''' network. On failure it returns an empty list and sets the error fields.
    ''' </summary>
    Private Shared Function GetSQLServers() As List(Of String)
        Try
            Dim lisReturn As New List(Of String)
            Dim table As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources()
            For Each row As DataRow In table.Rows
                If IsDBNull(row("Instancename")) Then
                    lisReturn.Add(DBCast.CStr(row("ServerName")))
                Else
                    lisReturn.Add(DBCast.CStr(row("ServerName")) & "\" & DBCast.CStr(row("Instancename")))
                End If
            Next
            Return lisReturn
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: GetSQLServers)"
            Return New List(Of String)
        End Try
    End Function
    ''' <summary>
    ''' Finds views that share a name with a defined table and records where each one reads from, so
    ''' that CheckTables can re-create them. Names containing MSMERGE are skipped. Errors are
    ''' swallowed and yield an empty list without touching the error fields.
    ''' </summary>
    Private Shared Function GetViewsFromDatabase() As List(Of ViewInfo)
        Try
            Dim lisViews As New List(Of ViewInfo)
            Dim conn As New SqlConnection(_ConnectionString)
            conn.Open()
            Dim adpTables As New SqlDataAdapter($"select * from INFORMATION_SCHEMA.TABLES", conn)
            Dim dsTables As New DataSet
            adpTables.Fill(dsTables)
            For Each row As DataRow In dsTables.Tables(0).Rows
                If DBCast.CStr(row("TABLE_TYPE")) = "VIEW" Then
                    Dim strTableName As String = DBCast.CStr(row("TABLE_NAME"))
                    If Not String.IsNullOrEmpty(strTableName) AndAlso
                       Not strTableName.ToUpper.Contains("MSMERGE") AndAlso
                       Not IsNothing(TableDefinitions.Tables.Find(Function(fc) fc.Name.ToUpper = strTableName.ToUpper)) Then
                        Dim dsView As New DataSet
                        ' sp_helptext returns the view definition split across rows of its Text
                        ' column; only the first row containing FROM is used.
                        Dim CMD As New SqlCommand("EXECUTE sp_helptext @objname", conn)
                        CMD.Parameters.AddWithValue("@objname", row("TABLE_NAME").ToString)
                        Dim adpView As New SqlDataAdapter With {
                            .SelectCommand = CMD
                        }
                        adpView.Fill(dsView)
                        For Each row2 As DataRow In dsView.Tables(0).Rows
                            Dim strSQL2 As String = DBCast.CStr(row2.Item("Text"))
                            If strSQL2.ToUpper.Contains("FROM") Then
                                ' Keeps everything after the first FROM in any case, then strips
                                ' any remaining upper-case FROM. For example, 'AS SELECT * FROM
                                ' Haupt.dbo.Kunden' gives 'Haupt.dbo.Kunden'.
                                strSQL2 = strSQL2.Substring(strSQL2.ToUpper.IndexOf("FROM") + 4)
                                strSQL2 = strSQL2.Replace("FROM", "").Trim
                                lisViews.Add(New ViewInfo With {.Name = strTableName, .Database = strSQL2})
                                Exit For
                            End If
                        Next

                    End If
                End If
            Next
            conn.Close()
            conn = Nothing
            Return lisViews
        Catch ex As Exception
            Return New List(Of ViewInfo)
        End Try
    End Function
    ''' <summary>
    ''' IsDatabaseAttached liefert die Namen der am Server angehängten Datenbanken,
    ''' die mit dem angegebenen Namen beginnen.
    ''' </summary>
    ''' <param name="pstrDBName">Anfang des gesuchten Datenbanknamens</param>
    ''' <param name="pintErrorNumber">Ausgabewert für die Fehlernummer</param>
    ''' <param name="pstrErrorMessage">Ausgabewert für den Fehlertext</param>
    ''' <returns>Liste der gefundenen Datenbanknamen. Bei Fehler Rückgabe einer leeren Liste.</returns>
    Private Shared Function IsDatabaseAttached(pstrDBName As String, ByRef pintErrorNumber As Integer, ByRef pstrErrorMessage As String) As List(Of String)
        ' Reads the server's database list through GetSchema("Databases") and returns the names
        ' that start with pstrDBName, compared case-insensitively and excluding one fixed name.
        ' Example: the prefix 'plan' returns both 'PLAN_A' and 'Planung'. The error parameters are
        ' only written on failure: a SqlException passes its own number, and any other exception,
        ' including a Nothing prefix, reports 1000.
        Try
            Dim lisReturn As New List(Of String)
            Using connection As New SqlConnection(_ConnectionString)
                connection.Open()
                Dim dt As DataTable = connection.GetSchema("Databases")
                connection.Close()
                Dim dbCount As Integer = 0
                For Each row As DataRow In dt.Rows
                    dbCount += 1
                    If row("database_name").ToString.ToUpper.StartsWith(pstrDBName.ToUpper) AndAlso
                       row("database_name").ToString.ToUpper <> "VELVELOR" Then
                        lisReturn.Add(row("database_name").ToString)
                    End If
                Next
            End Using
            Return lisReturn

        Catch sex As SqlException
            pintErrorNumber = sex.Number
            pstrErrorMessage = sex.Message
            Return New List(Of String)
        Catch ex As Exception
            pintErrorNumber = 1000
            pstrErrorMessage = ex.Message
            Return New List(Of String)
        End Try
    End Function
    ''' <summary>
    ''' UpdateDatabaseTables führt die gesammelten Update-Aktionen für die Datenbanktabellen aus.
    ''' </summary>
    Private Shared Sub UpdateDatabaseTables(plisUpdateAktionen As List(Of UpdateAktion))
        ' Runs the handlers one by one in list order. Each handler catches and records its own
        ' exceptions, so one failed action does not stop the ones after it; the outer Catch only
        ' sees errors outside the handlers.
        Try
            For Each UpdateTask As UpdateAktion In plisUpdateAktionen
                Select Case UpdateTask
                    Case UpdateAktion.BauphasenBZPGUID
                        UpdateReferenzBauphaseProjektdaten()
                    Case UpdateAktion.LohnartReihenfolge
                        UpdateReihenfolge()
                    Case UpdateAktion.ProjekteKundenNr
                        UpdateFieldLength_Plan_BZP_Projekte_KundeNr()
                    Case UpdateAktion.FahrzeugeMaschinenNummer
                        UpdateFahrzeugeMaschinenNummer()
                    Case UpdateAktion.FahrzeugeMaschinenDefekt
                        UpdateFahrzeugeMaschinenDefekt()
                    Case UpdateAktion.BauphasenMitarbeiterNachkalk
                        UpdateFieldLength_Plan_BZP_Bauphasen_Mitarbeiternachkalk()
                    Case UpdateAktion.ProjekteAktiviert
                        UpdateProjekteAktiviert()
                    Case UpdateAktion.ProjekteBeginnEnde
                        UpdateProjekteBeginnEnde()
                End Select
            Next

        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateDatabaseTables)"
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Sets Defekt to 'FALSE' where it is NULL, so rows that existed before CheckTables added the
    ''' column read as not defective.
    ''' </summary>
    Private Shared Sub UpdateFahrzeugeMaschinenDefekt()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim strSQL As String = $"update Plan_Fahrzeuge_Maschinen set Defekt = 'FALSE' where Defekt is NULL"
            Dim comm As New SqlCommand(strSQL, connMitarbeiter)
            comm.ExecuteNonQuery()
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateReihenfolge)"
        End Try
    End Sub
    ''' <summary>
    ''' Gives rows that predate the Nummer column the value 0; rows that already have a value are
    ''' untouched.
    ''' </summary>
    Private Shared Sub UpdateFahrzeugeMaschinenNummer()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim strSQL As String = $"update Plan_Fahrzeuge_Maschinen set Nummer = 0 where Nummer is NULL"
            Dim comm As New SqlCommand(strSQL, connMitarbeiter)
            comm.ExecuteNonQuery()
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateReihenfolge)"
        End Try
    End Sub
    ''' <summary>
    ''' Widens MitarbeiterNachkalk to varchar(300). CheckStructures queues this only while the
    ''' column reports size 100, so it stops being queued after a successful run.
    ''' </summary>
    Private Shared Sub UpdateFieldLength_Plan_BZP_Bauphasen_Mitarbeiternachkalk()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim strSQL As String = $"alter table Plan_BZP_Bauphasen alter column MitarbeiterNachkalk varchar(300)"
            Dim comm As New SqlCommand(strSQL, connMitarbeiter)
            comm.ExecuteNonQuery()
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateFieldLength_Plan_BZP_Projekte_KundeNr)"
        End Try
    End Sub

    ''' <summary>
    ''' Widens KundenNr to varchar(10) and then prefixes every customer number with 'K', so
    ''' '1234567' becomes 'K1234567' and NULL stays NULL. Because CheckStructures queues this only
    ''' while the column has size 7, the prefix is not applied twice after a successful run.
    ''' </summary>
    Private Shared Sub UpdateFieldLength_Plan_BZP_Projekte_KundeNr()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim strSQL As String = $"alter table Plan_BZP_Projekte alter column KundenNr varchar(10)"
            Dim comm As New SqlCommand(strSQL, connMitarbeiter)
            comm.ExecuteNonQuery()
            strSQL = $"update Plan_BZP_Projekte set KundenNr = 'K' + KundenNr"
            Dim comm2 As New SqlCommand(strSQL, connMitarbeiter)
            comm2.ExecuteNonQuery()
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateFieldLength_Plan_BZP_Projekte_KundeNr)"
        End Try
    End Sub
    Private Shared Sub UpdateFieldLength_Test()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim strSQL As String = $"alter table Test1 alter column FeldA nvarchar(20)"
            Dim comm As New SqlCommand(strSQL, connMitarbeiter)
            comm.ExecuteNonQuery()
            strSQL = $"update Test1 set FeldA = '01234567890123456789'"
            Dim comm2 As New SqlCommand(strSQL, connMitarbeiter)
            comm2.ExecuteNonQuery()
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateFieldLength_Plan_BZP_Projekte_KundeNr)"
        End Try
    End Sub

    ''' <summary>
    ''' Re-activates projects whose InAktivGültigAb lies after today. Projects with a current, past
    ''' or NULL date keep their Aktiviert value. This runs on every successful CheckDatabase.
    ''' </summary>
    Private Shared Sub UpdateProjekteAktiviert()
        Try
            Dim connProjekte As New SqlConnection(_ConnectionString)
            connProjekte.Open()

            Dim comm As New SqlCommand($"update Plan_BZP_Projekte set Aktiviert=1 where (Aktiviert=0 or Aktiviert is null) and InAktivGültigAb >= @InAktivGültigAb", connProjekte)
            comm.Parameters.AddWithValue("@InAktivGültigAb", Date.Today.AddDays(1))
            comm.ExecuteNonQuery()

            connProjekte.Close()
            connProjekte = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateProjekteAktiviert)"
        End Try
    End Sub
    ''' <summary>
    ''' Queued on every successful CheckDatabase, so PrjBeginn and PrjEndeKalk are set to NULL in
    ''' all projects each time the check passes. PrjEndeFix is cleared only where it holds the fixed
    ''' date passed as a parameter.
    ''' </summary>
    Private Shared Sub UpdateProjekteBeginnEnde()
        Try
            Dim connProjekte As New SqlConnection(_ConnectionString)
            connProjekte.Open()
            Dim comm As New SqlCommand($"update Plan_BZP_Projekte set PrjBeginn=null where not PrjBeginn is null", connProjekte)
            comm.ExecuteNonQuery()
            Dim comm2 As New SqlCommand($"update Plan_BZP_Projekte set PrjEndeKalk=null where not PrjEndeKalk is null", connProjekte)
            comm2.ExecuteNonQuery()

            Dim comm4 As New SqlCommand($"update Plan_BZP_Projekte set PrjEndeFix=null where PrjEndeFix = @PrjEndeFix", connProjekte)
            comm4.Parameters.AddWithValue("@PrjEndeFix", New Date(2000, 1, 1))
            comm4.ExecuteNonQuery()
            connProjekte.Close()
            connProjekte = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateProjekteBeginnEnde)"
        End Try
    End Sub
    ''' <summary>
    ''' Turns construction phases that have no BZPGUID yet into per-day booking rows in
    ''' Plan_Projektdaten. ConvertNummer runs first so the staff numbers are normalized. Each phase
    ''' then gets a new GUID. For each staff entry and each vehicle or machine entry, one row
    ''' carrying that GUID is inserted per working day of the phase.
    ''' </summary>
    Private Shared Sub UpdateReferenzBauphaseProjektdaten()
        Try
            ConvertNummer()
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim adpBPPrj As New SqlDataAdapter($"select * from Plan_BZP_Bauphasen where BZPGUID is null", connMitarbeiter)
            Dim dsBPPrj As New DataSet
            adpBPPrj.Fill(dsBPPrj)
            For r As Integer = 0 To dsBPPrj.Tables(0).Rows.Count - 1
                Dim BPGUID As String = Guid.NewGuid.ToString
                Dim strSQL As String = $"update Plan_BZP_Bauphasen set BZPGUID = '{BPGUID}' where PrjNr = @PrjNr and Bauphase = {dsBPPrj.Tables(0).Rows(r).Item("Bauphase").ToString}"
                Dim comm As New SqlCommand(strSQL, connMitarbeiter)
                comm.Parameters.AddWithValue("@PrjNr", If(DBCast.CStr(dsBPPrj.Tables(0).Rows(r).Item("PrjNr")), String.Empty))
                comm.ExecuteNonQuery()
                Dim strAry() As String
                If Not String.IsNullOrEmpty(dsBPPrj.Tables(0).Rows(r).Item("MitarbeiterNachkalk").ToString.Trim) Then
                    strAry = dsBPPrj.Tables(0).Rows(r).Item("MitarbeiterNachkalk").ToString.Split(";")
                Else
                    ' An empty list is treated as the single dummy staff number, so each phase
                    ' yields at least one staff booking series.
                    strAry = RESOURCE_MITARBEITER_DUMMY.Split(";")
                End If
                For i As Integer = 0 To strAry.GetUpperBound(0)

                    Dim psngStartDate As Date? = DBCast.CDate(dsBPPrj.Tables(0).Rows(r).Item("Beginn"))
                    Dim intDauerTage As Integer = DBCast.CInt(dsBPPrj.Tables(0).Rows(r).Item("Dauer"))
                    Dim daycount As Integer = 0
                    ' A NULL Beginn falls back to a fixed date.
                    Dim BPDatum As Date = If(psngStartDate, New Date(2000, 1, 1))
                    ' The loop inserts before it tests the count, so a Dauer of 0 or less still
                    ' produces one row.
                    Do
                        ' Staff rows store the staff number in Nummer with FM_Index 0 and Typ 0;
                        ' the date is written as a dd.MM.yyyy text literal.
                        strSQL = $"insert into Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) values ('{Guid.NewGuid.ToString}', @PrjNr, '{BPDatum.ToString("dd.MM.yyyy")}', 0, @Nummer, 3, 'false', 'false', 'true', 'true', 0, '{BPGUID}', '{If(DBCast.CBool(dsBPPrj.Tables(0).Rows(r).Item("Reparatur")) = True, "true", "false")}')"
                        Dim comm2 As New SqlCommand(strSQL, connMitarbeiter)
                        comm2.Parameters.AddWithValue("@PrjNr", If(DBCast.CStr(dsBPPrj.Tables(0).Rows(r).Item("PrjNr")), String.Empty))
                        comm2.Parameters.AddWithValue("@Nummer", strAry(i))
                        comm2.ExecuteNonQuery()
                        daycount += 1
                        If daycount >= intDauerTage Then Exit Do
                        BPDatum = DateAdd(DateInterval.Day, 1, BPDatum)
                        ' Weekday counts Sunday as 1 and Saturday as 7, so a step onto Saturday
                        ' jumps to Monday and a step onto Sunday moves to Monday. Example: a
                        ' Beginn on a Friday with Dauer 3 books Friday, Monday and Tuesday. A
                        ' Beginn that falls on a weekend is itself booked; only the later days
                        ' skip weekends.
                        If Weekday(BPDatum) = 7 Then
                            BPDatum = DateAdd(DateInterval.Day, 2, BPDatum)
                        ElseIf Weekday(BPDatum) = 1 Then
                            BPDatum = DateAdd(DateInterval.Day, 1, BPDatum)
                        End If
                    Loop
                Next
                If Not String.IsNullOrEmpty(dsBPPrj.Tables(0).Rows(r).Item("FahrzeugeMaschinen").ToString.Trim) Then
                    Dim strAryFM As String() = dsBPPrj.Tables(0).Rows(r).Item("FahrzeugeMaschinen").ToString.Split(";")
                    For i As Integer = 0 To strAryFM.GetUpperBound(0)

                        Dim psngStartDate As Date? = DBCast.CDate(dsBPPrj.Tables(0).Rows(r).Item("Beginn"))
                        Dim intDauerTage As Integer = DBCast.CInt(dsBPPrj.Tables(0).Rows(r).Item("Dauer"))
                        Dim daycount As Integer = 0
                        Dim BPDatum As Date = If(psngStartDate, New Date(2000, 1, 1))
                        Do
                            Dim intNummer As Integer = 0
                            ' Non-numeric or non-positive entries leave intNummer at 0 and reach
                            ' Exit Do below, so they produce no rows.
                            Integer.TryParse(strAryFM(i), intNummer)
                            If intNummer > 0 Then
                                Dim intTyp As Integer = 0
                                ' Example: 5120 becomes a vehicle (Typ 1), 7300 a machine (Typ 2),
                                ' and 120 keeps Typ 0.
                                If intNummer >= Fahrzeuge_Index_Min AndAlso intNummer <= Fahrzeuge_Index_Max Then
                                    intTyp = ResourceTyp.Fahrzeug
                                ElseIf intNummer >= Maschinen_Index_Min AndAlso intNummer <= Maschinen_Index_Max Then
                                    intTyp = ResourceTyp.Maschine
                                End If
                                ' Vehicle and machine rows put the number in FM_Index and leave
                                ' Nummer empty.
                                Dim strSQL2 As String = $"insert into Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur) values ('{Guid.NewGuid.ToString}', @PrjNr, '{BPDatum.ToString("dd.MM.yyyy")}', {intNummer.ToString}, '', 3, 'false', 'false', 'true', 'true', {intTyp.ToString}, '{BPGUID}', '{If(DBCast.CBool(dsBPPrj.Tables(0).Rows(r).Item("Reparatur")) = True, "true", "false")}')"
                                Dim comm2 As New SqlCommand(strSQL2, connMitarbeiter)
                                comm2.Parameters.AddWithValue("@PrjNr", If(DBCast.CStr(dsBPPrj.Tables(0).Rows(r).Item("PrjNr")), String.Empty))
                                comm2.ExecuteNonQuery()
                                daycount += 1
                                If daycount >= intDauerTage Then Exit Do
                                BPDatum = DateAdd(DateInterval.Day, 1, BPDatum)
                                If Weekday(BPDatum) = 7 Then
                                    BPDatum = DateAdd(DateInterval.Day, 2, BPDatum)
                                ElseIf Weekday(BPDatum) = 1 Then
                                    BPDatum = DateAdd(DateInterval.Day, 1, BPDatum)
                                End If
                            Else
                                Exit Do
                            End If
                        Loop
                    Next
                End If
            Next
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateReferenzBauphaseProjektdaten)"
        End Try
    End Sub

    ''' <summary>
    ''' Sets Reihenfolge to 0 where it is NULL, so rows that predate the column CheckTables added to
    ''' Nachka_Lohnarten get a value.
    ''' </summary>
    Private Shared Sub UpdateReihenfolge()
        Try
            Dim connMitarbeiter As New SqlConnection(_ConnectionString)
            connMitarbeiter.Open()
            Dim strSQL As String = $"update Nachka_Lohnarten set Reihenfolge = 0 where Reihenfolge is null"
            Dim comm As New SqlCommand(strSQL, connMitarbeiter)
            comm.ExecuteNonQuery()
            connMitarbeiter.Close()
            connMitarbeiter = Nothing
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: UpdateReihenfolge)"
        End Try
    End Sub

    ''' <summary>
    ''' Appends the text plus a line break to the file, creating the file if needed; a write failure
    ''' is recorded in the error fields rather than thrown.
    ''' </summary>
    Private Shared Sub WriteProtokoll(pstrFileName As String, pstrContent As String)
        Try
            My.Computer.FileSystem.WriteAllText(pstrFileName, pstrContent & vbNewLine, True)
        Catch ex As Exception
            _HasError = True
            _ErrorInfoText = ex.Message & vbNewLine & "(Modul: WriteProtokoll)"
        End Try
    End Sub


#End Region

End Class
