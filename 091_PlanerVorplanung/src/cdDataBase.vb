''' <summary>
''' Gives the planner read and write access to tables that live either in Jet (Access) files or on
''' SQL Server, choosing the backend on every call from MySecurity's database type. Callers pass an
''' eDB value plus a table name or a query with brace placeholders. The code resolves a Jet file
''' through getDBNameJET, or an SQL table prefix and database suffix through getDBNameBase and
''' getDBSuffixSQL, and then fills a DataTable or runs a command. Jet connections are opened per
''' call and closed afterwards, while SQL Server work reuses two cached connections. A single
''' "current edit table" can keep its adapter alive so UpdateCurrentEditTable can later write it
''' back. Security and FirmenNr have to be set first, because nearly every path reads MySecurity and
''' MyFirma.
''' </summary>
Public Class cdDataBase
    ' --------------------------------------------------------------------------------------------------
    ' diese Klasse managed den Datenbankzugriff für den Planer
    '
    ' Die Daten liegen entweder in Access Datenbanken (Jet) oder auf einem SQL Server.
    ' Bei Jet wird über die Firmentabelle in velvelor.mdb festgestellt, welche Firma momentan geladen ist
    ' und welche Datei zu der gewünschten Datenbank gehört.
    ' Bei SQL Server werden eine Connection und ein Adapter bzw. Command benötigt.
    ' Es gibt zwei Connection Objekte: eines für Velvelor und eines für alle anderen Datenbanken.
    '
    ' Aufrufe in der Form createDataTable (Enum, Tabelle, Felder, Bedingung, optional neuer Tabellenname) Result: DataTable
    ' ----------------------------------------------
    ' Zentrales Objekt für den Zugriff auf die Daten
    ' dieses Objekt wird initialisiert mit Security + FirmenNr
    ' --------------------------------------------------------------------------------------------------
    Private mySQLConnection As New SqlClient.SqlConnection
    ''' <summary>
    ''' Cached connection for the shared database, picked by getDatabaseConnectionSQL when the
    ''' suffix is empty; mySQLConnection above is the company counterpart, and both are replaced
    ''' whenever they are found not Open.
    ''' </summary>
    Private mySQLVelvelorConnection As New SqlClient.SqlConnection
    ''' <summary>
    ''' Jet connection handed over by createNewDataTable while keepCurrentAdapter is set, so the
    ''' edit table's adapter can still reach its file; closeCurrentEditTable closes it.
    ''' </summary>
    Private myEditConJET As OleDb.OleDbConnection
    ''' <summary>
    ''' Adapter that filled the current edit table under Jet; UpdateCurrentEditTable attaches a
    ''' command builder to it, writes back and refills through it.
    ''' </summary>
    Private myEditDAJet As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' SQL counterpart of myEditDAJet; it runs on one of the cached SQL connections, so there is no
    ''' separate edit connection field for SQL.
    ''' </summary>
    Private myEditDASql As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Table returned by createTableAsCurrentEditTable and written back by UpdateCurrentEditTable.
    ''' </summary>
    Private myCurrentEditTable As DataTable
    ''' <summary>
    ''' True only for the duration of createTableAsCurrentEditTable's call into createDataTable; it
    ''' makes createNewDataTable store adapter and connection instead of disposing them, and makes
    ''' wdExecuteScalar/wdExecuteDelete leave their Jet connection open.
    ''' </summary>
    Private keepCurrentAdapter As Boolean = False
    ''' <summary>
    ''' Cached copy of the Firma table from velvelor.mdb; getVelvelorFirmaJet fills it once and
    ''' reuses it unless asked to refresh.
    ''' </summary>
    Private myVelvelorFirma As DataTable = New DataTable
    ''' <summary>
    ''' Row of the Firma table whose RecordNr equals MyFirma, cached by getCurrentVelvelorFirmaJet
    ''' to skip the scan on repeat calls.
    ''' </summary>
    Private myCurrentVelvelorFirma As DataRow

    ''' <summary>
    ''' Supplies database type, paths and SQL credentials; every query method dereferences it, so
    ''' Security must be set before any of them runs.
    ''' </summary>
    Private MySecurity As SecurityClass
    ''' <summary>
    ''' Company number as text; checkFirma requires it to be non-empty and numeric, and it is used
    ''' both as is (when three characters long) and via CInt formatted as "000".
    ''' </summary>
    Private MyFirma As String
    ''' <summary>
    ''' Path caches below: an empty string means "not yet loaded" and triggers the lookup in the
    ''' matching property.
    ''' </summary>
    Private WDAppPath As String = ""
    Private WDDokuPath As String = ""
    Private WDDataPath As String = ""
    Private PLDataPath As String = ""
    ''' <summary>
    ''' Last value computed by the DatabaseType property; internal methods switch on
    ''' MySecurity.DatabaseType directly instead.
    ''' </summary>
    Private WDDatabaseType As eDatabaseType

    ''' <summary>
    ''' The integer value of each member indexes DBArray in getDBNameBase, so the order here must
    ''' match that array (e.g. Planer = 8 gives "Plan", Kunden = 17 gives "SKunde"); a new member
    ''' needs an entry at the same position.
    ''' </summary>
    Public Enum eDB
        ABI
        Bestellung
        Firmen
        Inventur
        Kassenbuch
        Lager
        Nachkalkulation
        OP
        Planer
        Projektleistungen
        Projekt
        RechnungsAusgbangsbuch
        Reparatur
        Adressen
        Architekten
        Artikel
        Interessenten
        Kunden
        Leistungen
        Lieferanten
        StundenVerrechnungsSatz
        Taetigkeiten
        TechnischerPlatz
        Warengruppen
        Aufmassformel
        BLZ
        PLZ
        Vorwahl
        Velvelor
        Dokumente
    End Enum


    ''' <summary>
    ''' Mirrors SecurityClass.eDatabaseType with the same three values so callers outside this class
    ''' need not reference SecurityClass.
    ''' </summary>
    Public Enum eDatabaseType
        SQL = 0
        Jet = 1
        Undefined = 2
    End Enum


    Public WriteOnly Property Security() As SecurityClass
        Set(ByVal val As SecurityClass)
            MySecurity = val
        End Set
    End Property


    Public Property FirmenNr() As String
        Get
            Return MyFirma
        End Get
        Set(ByVal FirmaVelvelor As String)
            MyFirma = FirmaVelvelor
        End Set
    End Property


    ''' <summary>
    ''' Read lazily from MySecurity on first access and kept, so later changes in MySecurity are not
    ''' seen.
    ''' </summary>
    Public ReadOnly Property VelvelorAppPath() As String
        Get
            If WDAppPath.Length = 0 Then WDAppPath = MySecurity.VelvelorAppPath
            Return WDAppPath
        End Get
    End Property


    Public ReadOnly Property VelvelorDokuPath() As String
        Get
            If WDDokuPath.Length = 0 Then WDDokuPath = MySecurity.VelvelorDokuPath
            Return WDDokuPath
        End Get
    End Property


    ''' <summary>
    ''' The getter always routes through getVelvelorDataPath and stores its result, so the first
    ''' fallback path becomes the cached value for later calls.
    ''' </summary>
    Public Property VelvelorDataPath() As String
        Get
            WDDataPath = getVelvelorDataPath()
            Return WDDataPath
        End Get
        Set(ByVal pWinDataPath As String)
            WDDataPath = pWinDataPath
            ' Normalises to a trailing backslash so file names can be appended directly, e.g.
            ' "D:\Velvelor" becomes "D:\Velvelor\".
            If WDDataPath.Length > 0 Then
                If WDDataPath.Substring(WDDataPath.Length - 1) <> "\" Then
                    WDDataPath += "\"
                End If
                ' If velvelor.mdb is not found there, the path is cleared after the message, so
                ' the getter falls back to the application path plus "daten\".
                If Not System.IO.File.Exists(WDDataPath & "\velvelor.mdb") Then
                    MessageBox.Show("Ungültiges Velvelor Datenverzeichnis: " & WDDataPath)
                    WDDataPath = ""
                End If
            Else
                ' An empty argument selects the default data folder under the application path.
                WDDataPath = VelvelorAppPath & "Daten\"
            End If
        End Set
    End Property


    ''' <summary>
    ''' On the first call PLDataPath is empty, so MySecurity.PlanerPath + "daten\" is computed and
    ''' stored; later calls return the stored value.
    ''' </summary>
    Public ReadOnly Property PlanerDataPath() As String
        Get
            PLDataPath = getPlanerDataPath()
            Return PLDataPath
        End Get
    End Property


    ''' <summary>
    ''' Translates SecurityClass's enum into this class's enum value by value.
    ''' </summary>
    Public ReadOnly Property DatabaseType() As eDatabaseType
        Get
            Select Case MySecurity.DatabaseType

                Case SecurityClass.eDatabaseType.Jet
                    WDDatabaseType = cdDataBase.eDatabaseType.Jet
                Case SecurityClass.eDatabaseType.SQL
                    WDDatabaseType = cdDataBase.eDatabaseType.SQL
                Case SecurityClass.eDatabaseType.Undefined
                    WDDatabaseType = cdDataBase.eDatabaseType.Undefined

            End Select
            Return WDDatabaseType
        End Get
    End Property


    ''' <summary>
    ''' Returns the set data path if there is one, otherwise the application path plus "daten\"; the
    ''' result is not stored here, the property getter does that.
    ''' </summary>
    Private Function getVelvelorDataPath() As String

        If WDDataPath.Length > 0 Then
            getVelvelorDataPath = WDDataPath
        Else
            getVelvelorDataPath = MySecurity.VelvelorAppPath.ToString & "daten\"
        End If

    End Function


    ''' <summary>
    ''' Same scheme as getVelvelorDataPath, based on the planner path.
    ''' </summary>
    Private Function getPlanerDataPath() As String

        If PLDataPath.Length > 0 Then
            getPlanerDataPath = PLDataPath
        Else
            getPlanerDataPath = MySecurity.PlanerPath + "daten\"
        End If

    End Function


    ''' <summary>
    ''' Returns False when the read failed (createDataTable then returns Nothing after showing its
    ''' own message); otherwise the new table replaces any table of the same name in pDataSet.
    ''' </summary>
    Public Function createTableInDataSet(ByRef pDataSet As DataSet, ByVal Datenbank As eDB, ByVal Tabelle As String, ByVal pFelder As String, ByVal Bedingung As String, Optional ByVal NeuerTabellenName As String = "") As Boolean

        Dim TmpTable As DataTable

        TmpTable = createDataTable(Datenbank, Tabelle, pFelder, Bedingung, NeuerTabellenName)
        If TmpTable Is Nothing Then Return False
        ' DataSet.Tables.Add throws on a duplicate name, so an older table with the same name is
        ' removed first.
        If pDataSet.Tables.Contains(TmpTable.TableName) Then pDataSet.Tables.Remove(TmpTable.TableName)
        pDataSet.Tables.Add(TmpTable)
        Return True

    End Function


    ''' <summary>
    ''' Loads a table that stays editable: the adapter (and for Jet the open connection) that filled
    ''' it are kept for UpdateCurrentEditTable.
    ''' </summary>
    Public Function createTableAsCurrentEditTable(ByVal Datenbank As eDB, ByVal Tabelle As String, Optional ByVal pFelder As String = "", Optional ByVal Bedingung As String = "", Optional ByVal NeuerTabellenName As String = "") As DataTable

        ' Releases the previous edit table and its adapter first, since only one set of edit
        ' fields exists.
        closeCurrentEditTable()
        ' The flag is raised only around this one call so other reads keep disposing their
        ' adapters.
        keepCurrentAdapter = True
        myCurrentEditTable = createDataTable(Datenbank, Tabelle, pFelder, Bedingung, NeuerTabellenName)
        keepCurrentAdapter = False
        Return myCurrentEditTable

    End Function


    ''' <summary>
    ''' Disposes both adapters, closes the Jet edit connection and disposes the table; the SQL
    ''' connection is left open because it is the shared cached one, and any exception during
    ''' cleanup is swallowed.
    ''' </summary>
    Public Sub closeCurrentEditTable()

        Try
            If Not (myEditDASql Is Nothing) Then myEditDASql.Dispose()
            If Not (myEditDAJet Is Nothing) Then myEditDAJet.Dispose()
            If Not (myEditConJET Is Nothing) Then myEditConJET.Close()
            If Not (myCurrentEditTable Is Nothing) Then myCurrentEditTable.Dispose()
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns True on success, and also for an undefined database type, in which case nothing is
    ''' written; on failure it shows a message and returns False.
    ''' </summary>
    Public Function UpdateCurrentEditTable() As Boolean

        Dim ret As Boolean = True

        Select Case MySecurity.DatabaseType

            Case SecurityClass.eDatabaseType.Jet
                Try
                    ' The command builder hooks itself onto the adapter and derives
                    ' INSERT/UPDATE/DELETE from the adapter's SELECT, so the variable is never
                    ' read; the SELECT must return a key column for the builder to work.
                    Dim builder As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(myEditDAJet)
                    myEditDAJet.Update(myCurrentEditTable)
                    ' After writing, the Jet table is cleared and refilled so it reflects what the
                    ' file now holds; the SQL branch does no refill.
                    myCurrentEditTable.Clear()
                    myEditDAJet.Fill(myCurrentEditTable)
                Catch Ex As Exception
                    ret = False
                    MessageBox.Show("Die Werte in Tabelle " & myCurrentEditTable.TableName.ToString & " konnten nicht geschrieben werden." & vbCrLf & Ex.Message, "Fehler beim Speichern der Daten (JET)")
                End Try

            Case SecurityClass.eDatabaseType.SQL
                Try
                    Dim builder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(myEditDASql)
                    myEditDASql.Update(myCurrentEditTable)
                Catch Ex As Exception
                    ret = False
                    MessageBox.Show("Die Werte in Tabelle " & myCurrentEditTable.TableName.ToString & " konnten nicht geschrieben werden." & vbCrLf & Ex.Message, "Fehler beim Speichern der Daten (SQL)")
                End Try


        End Select
        Return ret


    End Function

    ' --------------------------------------------------------------------------------------------------
    Public Function createDataTableUsingSQLString(ByVal Datenbank As eDB, ByVal pSQlString As String, ByVal NeuerTabellenName As String) As DataTable

        ' Braces in the caller's query mark table names: under Jet "{Adr}" becomes "[Adr]", under
        ' SQL with eDB.Adressen it becomes "[SAdres_Adr]"; then Now()/GetDate() and LIKE wildcards
        ' are translated for the whole statement.
        Dim sqlstring As String

        sqlstring = pSQlString

        Select Case MySecurity.DatabaseType

            Case SecurityClass.eDatabaseType.Jet
                sqlstring = Replace(sqlstring, "{", "[")
                sqlstring = Replace(sqlstring, "}", "]")
            Case SecurityClass.eDatabaseType.SQL
                Dim cp As String = "[" & getDBNameBase(Datenbank) & "_"
                sqlstring = Replace(sqlstring, "{", cp)
                sqlstring = Replace(sqlstring, "}", "]")

        End Select

        ' Example under SQL: "... WHERE Datum < Now() AND Name like '*x*'" becomes "... WHERE
        ' Datum < GetDate() AND Name like '%x%'".
        sqlstring = replaceSQLJetSyntax(sqlstring)
        createDataTableUsingSQLString = createNewDataTable(Datenbank, sqlstring, NeuerTabellenName)


    End Function


    ''' <summary>
    ''' The caller supplies a separate statement per backend; only the brace placeholders are
    ''' replaced and no date or wildcard translation is done. With an undefined database type the
    ''' statement stays empty.
    ''' </summary>
    Public Function createDataTableUsingSQLStringRaw(ByVal Datenbank As eDB, ByVal cmdstringJET As String, ByVal cmdstringSQL As String, ByVal NeuerTabellenName As String) As DataTable

        Dim sqlstring As String = ""

        Select Case MySecurity.DatabaseType

            Case SecurityClass.eDatabaseType.Jet
                sqlstring = Replace(cmdstringJET, "{", "[")
                sqlstring = Replace(sqlstring, "}", "]")
            Case SecurityClass.eDatabaseType.SQL
                Dim cp As String = "[" & getDBNameBase(Datenbank) & "_"
                sqlstring = Replace(cmdstringSQL, "{", cp)
                sqlstring = Replace(sqlstring, "}", "]")

        End Select

        createDataTableUsingSQLStringRaw = createNewDataTable(Datenbank, sqlstring, NeuerTabellenName)

    End Function

    ' --------------------------------------------------------------------------------------------------
    Public Function createDataTable(ByVal Datenbank As eDB, ByVal Tabelle As String, Optional ByVal pFelder As String = "",
       Optional ByVal Bedingung As String = "", Optional ByVal NeuerTabellenName As String = "") As DataTable

        Dim tmpSQLString As String

        ' Without a new name the result table is named like the source table.
        If NeuerTabellenName = "" Then NeuerTabellenName = Tabelle

        ' Only the condition is translated by replaceSQLJetSyntax, not the field list.
        Dim whereClause As String = getWhereClause(Bedingung)
        whereClause = replaceSQLJetSyntax(whereClause)
        If pFelder = "" Then pFelder = "*"

        Dim Cmd As String = "SELECT " & pFelder & " FROM "
        ' A field list that already begins with "SELECT " is used as the whole head, e.g. "SELECT
        ' TOP 10 Name" gives "SELECT TOP 10 Name FROM "; the length test guards the
        ' seven-character Substring.
        If pFelder.Length > 6 AndAlso pFelder.Substring(0, 7).ToUpper = "SELECT " Then Cmd = pFelder & " FROM "

        tmpSQLString = ""
        Select Case MySecurity.DatabaseType
            Case SecurityClass.eDatabaseType.Jet
                ' Jet example: Tabelle "Kunden" with condition "Nr = 5" gives "SELECT * FROM
                ' [Kunden] WHERE Nr = 5".
                tmpSQLString = Cmd & "[" & Tabelle & "] " & whereClause
            Case SecurityClass.eDatabaseType.SQL

                Dim dbname As String = getDBNameBase(Datenbank)
                ' SQL tables carry the base name as prefix, e.g. eDB.Kunden and "Kunden" give
                ' "SELECT * FROM SKunde_Kunden WHERE Nr = 5".
                tmpSQLString = Cmd & dbname & "_" & Tabelle & " " & whereClause
        End Select

        createDataTable = createNewDataTable(Datenbank, tmpSQLString, NeuerTabellenName)

    End Function


    ''' <summary>
    ''' Runs the finished SELECT against the file or database for Datenbank and returns the filled
    ''' table named NeuerTabellenName, or Nothing after an error message.
    ''' </summary>
    Private Function createNewDataTable(ByVal Datenbank As eDB, ByVal SQLString As String, ByVal NeuerTabellenName As String) As DataTable

        Dim dt As New DataTable
        createNewDataTable = Nothing

        Select Case MySecurity.DatabaseType

            Case SecurityClass.eDatabaseType.Jet
                ' Jet opens a fresh connection to the resolved file for each read.
                Dim DBFile As String = getDBNameJET(Datenbank)
                Dim dbJetConnection As OleDb.OleDbConnection = getDatabaseConnectionJet(DBFile)
                Try
                    Dim myAdapter As New OleDb.OleDbDataAdapter(SQLString, dbJetConnection)
                    myAdapter.Fill(dt)
                    dt.TableName = NeuerTabellenName
                    createNewDataTable = dt
                    If keepCurrentAdapter Then
                        ' Ownership of adapter and connection moves to the edit fields;
                        ' closeCurrentEditTable releases them later.
                        myEditDAJet = myAdapter
                        myEditConJET = dbJetConnection
                    Else
                        ' Ordinary reads release the adapter and close the per-call Jet connection
                        ' at once.
                        myAdapter.Dispose()
                        dbJetConnection.Close()
                    End If
                Catch Ex As Exception
                    dbJetConnection.Close()
                    MessageBox.Show("Die Daten konnten nicht gelesen werden." & vbCrLf & Ex.Message, "Fehler beim Lesen der Daten (JET)")
                    createNewDataTable = Nothing
                End Try

            Case SecurityClass.eDatabaseType.SQL
                Dim CNstring As String
                Dim dbJetConnection As SqlClient.SqlConnection
                Dim dbName As String = ""
                CNstring = ""
                ' The suffix picks the connection: empty for shared databases, three digits for
                ' company ones. Its Boolean result is not checked, so if checkFirma rejects the
                ' number, CNstring stays empty and the shared connection is used.
                getDBSuffixSQL(Datenbank, CNstring)

                ' The SQL connection comes from the cache and is not closed here, so later calls
                ' can reuse it.
                dbJetConnection = getDatabaseConnectionSQL(CNstring)
                Try
                    Dim myAdapter As New SqlClient.SqlDataAdapter(SQLString, dbJetConnection)
                    myAdapter.Fill(dt)
                    dt.TableName = NeuerTabellenName
                    createNewDataTable = dt
                    If keepCurrentAdapter Then
                        myEditDASql = myAdapter
                    Else
                        myAdapter.Dispose()
                    End If
                Catch Ex As Exception
                    MessageBox.Show("Die Daten konnten nicht gelesen werden." & vbCrLf & Ex.Message, "Fehler beim Lesen der Daten (SQL)")
                    createNewDataTable = Nothing
                End Try

        End Select


    End Function


    ''' <summary>
    ''' Writes the pending changes of pDataTable back through an adapter whose commands a command
    ''' builder derives from "SELECT fields FROM table"; returns the number of rows written, or 0 on
    ''' failure.
    ''' </summary>
    Public Function updateDataTable(ByVal Datenbank As eDB, ByVal Tabelle As String, ByVal pFelder As String,
                               ByVal Bedingung As String, ByRef pDataTable As DataTable) As Integer

        Dim tmpSQLString As String

        ' Unlike createDataTable, no date or wildcard translation and no "SELECT " passthrough are
        ' applied here, and the Jet table name is not bracketed.
        If pFelder = "" Then pFelder = "*"

        tmpSQLString = "SELECT " & pFelder & " FROM "
        Dim whereClause As String = getWhereClause(Bedingung)
        Select Case MySecurity.DatabaseType
            Case SecurityClass.eDatabaseType.Jet
                Dim DBFile As String = getDBNameJET(Datenbank)
                Dim dbJetConnection As OleDb.OleDbConnection = getDatabaseConnectionJet(DBFile)
                tmpSQLString = tmpSQLString & Tabelle & " " & whereClause
                Try
                    Dim myAdapter As New OleDb.OleDbDataAdapter(tmpSQLString, dbJetConnection)
                    Dim builder As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(myAdapter)
                    updateDataTable = myAdapter.Update(pDataTable)
                    myAdapter.Dispose()
                    dbJetConnection.Close()
                Catch Ex As Exception
                    dbJetConnection.Close()
                    MessageBox.Show("Die Werte in Tabelle " & Tabelle & " konnten nicht geschrieben werden." & vbCrLf & Ex.Message, "Fehler beim Speichern der Daten (JET)")
                    updateDataTable = 0
                End Try
            Case SecurityClass.eDatabaseType.SQL
                Dim dbName As String = ""
                Dim dbSuffix As String = ""
                dbName = getDBNameBase(Datenbank)
                getDBSuffixSQL(Datenbank, dbSuffix)
                Dim dbJetConnection As SqlClient.SqlConnection = getDatabaseConnectionSQL(dbSuffix)
                tmpSQLString = tmpSQLString & dbName & "_" & Tabelle & " " & whereClause
                Try
                    Dim myAdapter As New SqlClient.SqlDataAdapter(tmpSQLString, dbJetConnection)
                    Dim builder As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(myAdapter)
                    ' SQL failures return 0 without a message, while the Jet branch shows one.
                    updateDataTable = myAdapter.Update(pDataTable)
                    myAdapter.Dispose()
                Catch Ex As Exception
                    updateDataTable = 0
                End Try
        End Select


    End Function

    ' --------------------------------------------------------------------------------------------------
    Public Function wdExecuteScalar(ByVal Datenbank As eDB, ByVal Tabelle As String, Optional ByVal pFeld As String = "*", Optional ByVal Bedingung As String = "") As Object

        Dim tmpSQLString As String

        ' Returns the first column of the first row, which is Nothing when no row matches, or
        ' Nothing after a failure; under Jet the per-call connection is closed unless
        ' keepCurrentAdapter is set.
        Dim whereClause As String = getWhereClause(Bedingung)
        tmpSQLString = "SELECT " & pFeld & " FROM "
        wdExecuteScalar = Nothing
        Select Case MySecurity.DatabaseType
            Case SecurityClass.eDatabaseType.Jet
                Dim DBFile As String = getDBNameJET(Datenbank)
                Dim dbJetConnection As OleDb.OleDbConnection = getDatabaseConnectionJet(DBFile)
                tmpSQLString = tmpSQLString & Tabelle & " " & whereClause
                Try
                    Dim myCommand As New OleDb.OleDbCommand(tmpSQLString, dbJetConnection)
                    wdExecuteScalar = myCommand.ExecuteScalar
                    If Not keepCurrentAdapter Then dbJetConnection.Close()
                Catch Ex As Exception
                    If Not keepCurrentAdapter Then dbJetConnection.Close()
                    MessageBox.Show("Die Abfrage auf Tabelle " & Tabelle & " ist fehlgeschlagen." & vbCrLf & Ex.Message, "Fehler beim Lesen der Daten (JET)")
                    wdExecuteScalar = Nothing
                End Try
            Case SecurityClass.eDatabaseType.SQL
                Dim dbName As String = getDBNameBase(Datenbank)
                Dim dbSuffix As String = ""
                getDBSuffixSQL(Datenbank, dbSuffix)
                Dim dbJetConnection As SqlClient.SqlConnection = getDatabaseConnectionSQL(dbSuffix)
                tmpSQLString = tmpSQLString & dbName & "_" & Tabelle & " " & whereClause
                Try
                    Dim myCommand As New SqlClient.SqlCommand(tmpSQLString, dbJetConnection)
                    wdExecuteScalar = myCommand.ExecuteScalar
                Catch Ex As Exception
                    wdExecuteScalar = Nothing
                End Try
        End Select


    End Function


    Public Function wdExecuteDelete(ByVal Datenbank As eDB, ByVal Tabelle As String, ByVal Bedingung As String) As Integer

        Dim tmpSQLString As String

        ' Returns the number of deleted rows, or -1 on failure or for an undefined database type;
        ' an empty condition yields no WHERE clause, so every row of the table is deleted.
        Dim whereClause As String = getWhereClause(Bedingung)

        tmpSQLString = "DELETE FROM "
        wdExecuteDelete = -1
        Select Case MySecurity.DatabaseType
            Case SecurityClass.eDatabaseType.Jet
                Dim DBFile As String = getDBNameJET(Datenbank)
                Dim dbJetConnection As OleDb.OleDbConnection = getDatabaseConnectionJet(DBFile)
                tmpSQLString = tmpSQLString & Tabelle & " " & whereClause
                Try
                    Dim myCommand As New OleDb.OleDbCommand(tmpSQLString, dbJetConnection)
                    wdExecuteDelete = myCommand.ExecuteNonQuery
                    If Not keepCurrentAdapter Then dbJetConnection.Close()
                Catch Ex As Exception
                    If Not keepCurrentAdapter Then dbJetConnection.Close()
                    wdExecuteDelete = -1
                End Try
            Case SecurityClass.eDatabaseType.SQL
                Dim dbName As String = getDBNameBase(Datenbank)
                Dim dbSuffix As String = ""
                getDBSuffixSQL(Datenbank, dbSuffix)
                Dim dbJetConnection As SqlClient.SqlConnection = getDatabaseConnectionSQL(dbSuffix)
                tmpSQLString = tmpSQLString & dbName & "_" & Tabelle & " " & whereClause
                Try
                    Dim myCommand As New SqlClient.SqlCommand(tmpSQLString, dbJetConnection)
                    wdExecuteDelete = myCommand.ExecuteNonQuery
                Catch Ex As Exception
                    wdExecuteDelete = -1
                End Try
        End Select


    End Function

    ''' <summary>
    ''' Makes date functions and LIKE wildcards fit the active backend; an empty string is returned
    ''' unchanged.
    ''' </summary>
    Private Function replaceSQLJetSyntax(ByVal sqlString As String) As String

        If sqlString.Length = 0 Then Return sqlString

        Select Case MySecurity.DatabaseType

            Case SecurityClass.eDatabaseType.Jet
                ' Replacement ignores case, so "getdate()" is matched too.
                sqlString = Replace(sqlString, "GetDate()", "Now()", , , CompareMethod.Text)
            Case SecurityClass.eDatabaseType.SQL
                sqlString = Replace(sqlString, "Now()", "GetDate()", , , CompareMethod.Text)
                ' The wildcard swap runs only when "like" occurs after the first character, in any
                ' case, and it replaces only asterisks directly next to a single quote, so
                ' "'*mei*'" becomes "'%mei%'" while an asterisk inside the pattern stays.
                If sqlString.ToLower.IndexOf("like") > 0 Then
                    sqlString = Replace(sqlString, "'*", "'%", , , CompareMethod.Binary)
                    sqlString = Replace(sqlString, "*'", "%'", , , CompareMethod.Binary)
                End If
        End Select
        Return sqlString

    End Function


    ''' <summary>
    ''' Trims the condition and prefixes "WHERE " unless it already starts with WHERE or ORDER BY in
    ''' any case, e.g. "Nr = 5" gives "WHERE Nr = 5" and "order by Name" stays as given; empty input
    ''' gives "".
    ''' </summary>
    Private Function getWhereClause(ByVal Bedingung As String) As String

        Dim whereClause As String = Trim(Bedingung)
        If (whereClause.Length > 0) Then
            If (Not whereClause.ToUpper.StartsWith("WHERE", StringComparison.Ordinal)) AndAlso (Not whereClause.ToUpper.StartsWith("ORDER BY", StringComparison.Ordinal)) Then
                whereClause = "WHERE " + whereClause
            End If
        End If
        getWhereClause = whereClause

    End Function


    ''' <summary>
    ''' Opens a Jet 4.0 OleDb connection to the given file; if opening fails it shows a message and
    ''' still returns the unopened connection.
    ''' </summary>
    Public Function getDatabaseConnectionJet(ByVal dbName As String) As OleDb.OleDbConnection

        Dim dbConnection As OleDb.OleDbConnection = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OleDB.4.0;Data Source=" & dbName)
        Try
            dbConnection.Open()
        Catch ex As Exception
            MessageBox.Show("Die Verbindung zur Access Datenbank konnte nicht hergestellt werden: " + ex.Message + vbCrLf + dbName)
        End Try
        getDatabaseConnectionJet = dbConnection

    End Function


    ''' <summary>
    ''' Reads the column named DatabaseName from the current company row; a missing row or a missing
    ''' column both end in "".
    ''' </summary>
    Private Function getDBNameFromVelvelorFirmaJet(ByVal DatabaseName As String) As String

        Dim TmpFirm As DataRow
        Dim TmpStr As String = ""

        TmpFirm = getCurrentVelvelorFirmaJet()

        Try
            TmpStr = TmpFirm.Item(DatabaseName).ToString
        Catch ex As Exception
            TmpStr = ""
        End Try
        getDBNameFromVelvelorFirmaJet = TmpStr

    End Function


    ''' <summary>
    ''' Returns the Firma row whose RecordNr equals MyFirma, or Nothing if checkFirma fails or no
    ''' row matches; both sides go through CInt, so MyFirma "007" matches RecordNr 7.
    ''' </summary>
    Private Function getCurrentVelvelorFirmaJet(Optional ByVal refresh As Boolean = False) As DataRow

        Dim aFirma As DataRow
        Dim newTable As DataTable

        getCurrentVelvelorFirmaJet = Nothing
        If checkFirma() = False Then Exit Function

        ' The cached row is reused only while it still belongs to the current MyFirma, so changing
        ' FirmenNr forces a new scan.
        If (Not (myCurrentVelvelorFirma Is Nothing)) And (Not refresh) Then
            If CInt(myCurrentVelvelorFirma("RecordNr")) = CInt(MyFirma) Then
                getCurrentVelvelorFirmaJet = myCurrentVelvelorFirma
                Exit Function
            End If
        End If

        newTable = getVelvelorFirmaJet(refresh)
        For Each aFirma In newTable.Rows
            If CInt(aFirma("RecordNr")) = CInt(MyFirma) Then
                myCurrentVelvelorFirma = aFirma
                getCurrentVelvelorFirmaJet = aFirma
                Exit Function
            End If
        Next

    End Function


    ''' <summary>
    ''' Loads the Firma table from velvelor.mdb in VelvelorDataPath once and then serves the cached
    ''' table until refresh is passed.
    ''' </summary>
    Private Function getVelvelorFirmaJet(Optional ByVal refresh As Boolean = False) As DataTable

        Dim strFile As String
        Dim dbJetConnection As OleDb.OleDbConnection

        getVelvelorFirmaJet = Nothing

        If myVelvelorFirma.Rows.Count > 0 And Not refresh Then
            getVelvelorFirmaJet = myVelvelorFirma
            Exit Function
        End If

        strFile = "Provider=Microsoft.Jet.OleDB.4.0;Data Source=" & VelvelorDataPath & "velvelor.mdb"
        dbJetConnection = New OleDb.OleDbConnection(strFile)

        Try
            dbJetConnection.Open()
            Dim strSQL As String = "SELECT * FROM Firma"
            Dim MyAdapterFirma As New OleDb.OleDbDataAdapter(strSQL, dbJetConnection)
            myVelvelorFirma.Dispose()
            MyAdapterFirma.Fill(myVelvelorFirma)
        Catch Ex As Exception
            MessageBox.Show("Die Firmentabelle konnte nicht gelesen werden: " + Ex.Message + vbCrLf + strFile)
        End Try
        ' The connection is closed after both success and failure; after a failure the cached
        ' table is returned as it is.
        dbJetConnection.Close()
        getVelvelorFirmaJet = myVelvelorFirma

    End Function

    ' --------------------------------------------------------------------------------------------------
    ' liefert die offene SQL Verbindung für Velvelor (Firma leer) oder für die Firmendatenbank
    Public Function getDatabaseConnectionSQL(ByVal Firma As String) As SqlClient.SqlConnection

        ' there are 2 connection objects one for Velvelor and one for all other databases
        Dim tmpConnectionString As String
        Dim tmpConnectionVariable As SqlClient.SqlConnection

        ' Empty Firma selects the shared connection, anything else the company connection.
        If Firma = "" Then
            tmpConnectionVariable = mySQLVelvelorConnection
        Else
            tmpConnectionVariable = mySQLConnection
        End If
        ' An open cached connection is reused; one in any other state is closed and replaced by a
        ' new one.
        If Not (tmpConnectionVariable Is Nothing) Then
            If tmpConnectionVariable.State = ConnectionState.Open Then
                getDatabaseConnectionSQL = tmpConnectionVariable
                Exit Function
            End If
            Try
                tmpConnectionVariable.Close()
            Catch ex As Exception
            End Try
        End If
        ' Database name is "Velvelor" plus the suffix, e.g. "007" gives "Velvelor007", and an
        ' empty suffix gives "Velvelor"; SQL authentication uses MySecurity's credentials.
        tmpConnectionString = "Server='" & MySecurity.SQLServerName & "';User='" & MySecurity.SQLUserName & "';pwd='" & MySecurity.SQLPassword & "';Database='Velvelor" & Firma & "';Integrated Security='false';Connect Timeout=30"
        tmpConnectionVariable = New SqlClient.SqlConnection(tmpConnectionString)
        ' A connection that fails to open is still cached and returned, so the next call finds it
        ' not Open and tries again.
        Try
            tmpConnectionVariable.Open()
        Catch Ex As Exception
            MessageBox.Show("Die Verbindung zur SQL Datenbank konnte nicht hergestellt werden: " + Ex.Message)
        End Try
        If Firma = "" Then
            mySQLVelvelorConnection = tmpConnectionVariable
        Else
            mySQLConnection = tmpConnectionVariable
        End If
        getDatabaseConnectionSQL = tmpConnectionVariable
    End Function

    ' --------------------------------------------------------------------------------------------------
    Public Function SetDistinctDBConnection(ByVal ServerName As String, ByVal UserName As String, ByVal pw As String, ByVal FirmaNr As Integer) As Boolean

        Dim tmpConnectionString As String
        Dim tmpConnectionVariable As SqlClient.SqlConnection
        Dim DatabaseName As String

        ' FirmaNr 7 is formatted to "007" and connects to "Velvelor007" with the given server and
        ' credentials instead of MySecurity's.
        DatabaseName = Format(FirmaNr, "000")
        tmpConnectionVariable = mySQLConnection
        If Not (tmpConnectionVariable Is Nothing) Then
            Try
                tmpConnectionVariable.Close()
            Catch ex As Exception
            End Try
        End If
        tmpConnectionString = "Server='" & ServerName & "';User='" & UserName & "';pwd='" & pw & "';Database='Velvelor" & DatabaseName & "';Integrated Security='false';Connect Timeout=30"
        tmpConnectionVariable = New SqlClient.SqlConnection(tmpConnectionString)
        Try
            tmpConnectionVariable.Open()
        Catch Ex As Exception
            MessageBox.Show("Die Verbindung zur SQL Datenbank konnte nicht hergestellt werden: " + Ex.Message)
            ' On failure the old company connection stays in mySQLConnection but is closed, so the
            ' next getDatabaseConnectionSQL call builds a new one from MySecurity.
            Return False
        End Try
        mySQLConnection = tmpConnectionVariable
        Return True
    End Function


    ''' <summary>
    ''' Resolves the Jet file for a database in one of four ways: a path read from the company row
    ''' and moved to the data drive, a path derived from another entry by renaming, a per-company
    ''' file "cd" + base name + "." + three-digit number in the data or planner folder, or the fixed
    ''' velvelor.mdb. Any exception, e.g. CInt on a non-numeric MyFirma, ends in "".
    ''' </summary>
    Private Function getDBNameJET(ByVal db As eDB) As String

        Dim retStr As String = ""
        Dim tmpStr As String = getDBNameBase(db)

        Try
            Select Case db

                Case eDB.Firmen, eDB.Nachkalkulation, eDB.Projekt, eDB.Reparatur, eDB.Adressen, eDB.Architekten,
                     eDB.Artikel, eDB.Interessenten, eDB.Kunden, eDB.Leistungen, eDB.Lieferanten
                    ' The Firma row column used here is named like the base name, e.g. eDB.Kunden
                    ' reads column "SKunde".
                    retStr = getDBNameFromVelvelorFirmaJet(tmpStr)
                    changeVelvelorDrive(retStr)

                Case eDB.Projektleistungen
                    retStr = getDBNameFromVelvelorFirmaJet("Projek")
                    ' Derived from the Projek entry in any case, e.g. "D:\x\cdProjek.007" becomes
                    ' "D:\x\CDPleist.007".
                    retStr = Replace(retStr, "cdProjek", "CDPleist", , , CompareMethod.Text)
                    changeVelvelorDrive(retStr)

                Case eDB.Warengruppen
                    retStr = getDBNameFromVelvelorFirmaJet("SLeist")
                    retStr = Replace(retStr, "CDSLeist", "CDWaren", , , CompareMethod.Text)
                    changeVelvelorDrive(retStr)

                ' These three return "" after the message, so the later connection attempt gets no
                ' file name.
                Case eDB.BLZ, eDB.PLZ, eDB.Vorwahl
                    MessageBox.Show("Aktuelle Version - PLZ, BLZ, Vorwahl noch nicht verfügbar. Bitte Pfad konfigurieren")

                Case eDB.ABI, eDB.Bestellung, eDB.Inventur, eDB.Lager, eDB.OP, eDB.Kassenbuch,
                     eDB.RechnungsAusgbangsbuch, eDB.StundenVerrechnungsSatz, eDB.Taetigkeiten,
                     eDB.TechnischerPlatz, eDB.Aufmassformel, eDB.Dokumente
                    ' Example: eDB.Lager with MyFirma "7" gives VelvelorDataPath & "cdLagerd.007".
                    retStr = VelvelorDataPath & "cd" & tmpStr & "." & Format(CInt(MyFirma), "000")

                Case eDB.Velvelor
                    retStr = VelvelorDataPath & "Velvelor.mdb"

                Case eDB.Planer
                    retStr = PlanerDataPath & "cd" & tmpStr & "." & Format(CInt(MyFirma), "000")

                Case Else
                    MessageBox.Show("Fehler: Eintrag unvollständig in Select Case" & vbCrLf & "getDBNameJET - Zuordnung fehlt für <" + db.ToString + "> ", "Fehler")
            End Select
        Catch ex As Exception
        End Try
        getDBNameJET = retStr

    End Function


    ' ------------------------------------------------------------------------------------------------
    ' liefert in Firma die dreistellige FirmenNr bzw. leer für die gemeinsamen Datenbanken
    Private Function getDBSuffixSQL(ByVal db As eDB, ByRef Firma As String) As Boolean

        ' Returns False without changing Firma when checkFirma rejects MyFirma; otherwise Firma
        ' receives the suffix and True is returned.
        If checkFirma() = False Then Return False
        Select Case db
            ' These databases are shared by all companies and are reached through the Velvelor
            ' connection via the empty suffix.
            Case eDB.Velvelor, eDB.BLZ, eDB.PLZ, eDB.Vorwahl, eDB.Aufmassformel
                Firma = ""
            Case Else
                ' A three-character value is taken unchanged, anything else is formatted, e.g. "7"
                ' gives "007" and "12" gives "012".
                If MyFirma.Length = 3 Then
                    Firma = MyFirma
                Else
                    Firma = Format(CInt(MyFirma), "000")
                End If
        End Select
        Return True

    End Function


    ' ------------------------------------------------------------------------------------------------
    ' Ausgabewert der alleinige Datenbankname ohne Erweiterung
    Private Function getDBNameBase(ByVal db As eDB) As String

        Dim tmpstring As String = ""

        Dim DBArray() As String = {"ABI",
                            "Bestell",
                            "Firmen",
                            "Invent",
                            "Kassen",
                            "Lagerd",
                            "Nachka",
                            "OP",
                            "Plan",
                            "PLeist",
                            "Projek",
                            "Rechaus",
                            "Repara",
                            "SAdres",
                            "SArchi",
                            "SArtik",
                            "SInter",
                            "SKunde",
                            "SLeist",
                            "SLiefe",
                            "SVSatz",
                            "Tat",
                            "TechnPl",
                            "Waren",
                            "Aufmaßformeln",
                            "BLZ",
                            "PLZ",
                            "Vorwahl",
                            "Velvelor",
                            "Dok"}

        ' Indexes the array by the enum's integer value; each of the 30 eDB members has an entry
        ' in the same order.
        tmpstring = DBArray(db)
        getDBNameBase = tmpstring
    End Function


    ''' <summary>
    ''' Shows a message and returns False for an empty or non-numeric company number; MyFirma has to
    ''' be set through FirmenNr beforehand, since Length is read on it.
    ''' </summary>
    Private Function checkFirma() As Boolean

        If MyFirma.Length = 0 Then
            MessageBox.Show("Bitte wählen Sie ein Firma aus.", "Firma nicht bekannt")
            Return False
        End If
        If IsNumeric(MyFirma) = False Then
            MessageBox.Show("Firma kann nicht zugeornet werden . Index: " & MyFirma.ToString, "Firma nicht bekannt")
            Return False
        End If
        Return True

    End Function


    ''' <summary>
    ''' Puts the first character of the data path in front of the rest of PathFile, e.g. data path
    ''' "E:\..." turns "C:\x\f.mdb" into "E:\x\f.mdb"; on any exception, such as an empty PathFile,
    ''' PathFile stays unchanged.
    ''' </summary>
    Public Sub changeVelvelorDrive(ByRef PathFile As String)

        Dim DRV As String
        Try
            DRV = getVelvelorDataPath.Substring(0, 1)
            DRV = DRV & Trim(PathFile).Substring(1)
            PathFile = DRV

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Builds a LIKE condition joined by OR over a comma-separated field list, e.g. "Name, Ort"
    ''' with "*mei*" gives "Name Like '%mei%' OR Ort Like '%mei%'".
    ''' </summary>
    Public Function BuildSearchString(ByVal felder As String, ByVal suchbegriff As String) As String

        Dim retString As String
        Dim arr As String()
        Dim search As String

        retString = ""

        ' check suchbegriff
        search = suchbegriff
        If search.Length > 0 Then
            ' A leading asterisk becomes "%" and a trailing one is dropped, because "%" is
            ' appended after the term below anyway; without a leading asterisk the search matches
            ' only from the start of the field.
            If search.Substring(0, 1) = "*" Then search = "%" & search.Substring(1)
            If search.Substring(search.Length - 1) = "*" Then search = search.Substring(0, search.Length - 1)
        End If
        ' Single quotes are doubled so the term stays inside its quoted literal, e.g. "O'Neil"
        ' becomes "O''Neil".
        search = search.Replace("'", "''")

        arr = felder.Split(CType(",", Char()))
        For index As Integer = 0 To arr.GetLength(0) - 1
            retString = (retString & Trim(arr(index)) + " Like '" & search & "%' OR ")
        Next
        If retString.Length > 5 Then
            ' Removes the final " OR " (four characters) left after the last field.
            retString = retString.Substring(0, retString.Length - 4)
        End If
        BuildSearchString = retString

    End Function


End Class
