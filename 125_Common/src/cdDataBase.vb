' Reads and writes per-company tables that live either in Jet (Access) files or on SQL Server,
' with the backend chosen at each call from AppSettings.DatabaseType. A caller names a logical
' database by eDB plus a table name. getDBNameBase turns the enum into a name part. For Jet,
' getDBNameJET turns that part into a file path, looked up from the Firma row of the central file
' or built from a fixed pattern. For SQL, it becomes a table prefix, and getDBSuffixSQL and
' getDatabaseConnectionSQL pick the database. The createDataTable family builds a SELECT, adjusts
' dialect differences and fills a DataTable through createNewDataTable. FirmenNr must hold a
' numeric company number before most calls, because both path and name resolution depend on it.
' One edit table at a time can keep its adapter: createTableAsCurrentEditTable opens it,
' UpdateCurrentEditTable writes it back and closeCurrentEditTable releases it.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class cdDataBase

    ''' <summary>
    ''' Members 0 to 29 are used directly as indexes into listBases in getDBNameBase, so their order
    ''' must match that array. Keine (-1) has no entry there.
    ''' </summary>
    Public Enum eDB
        Keine = -1
        ABI = 0
        Bestellung = 1
        Firmen = 2
        Inventur = 3
        Kassenbuch = 4
        Lager = 5
        Nachkalkulation = 6
        OP = 7
        Planer = 8
        Projektleistungen = 9
        Projekt = 10
        RechnungsAusgbangsbuch = 11
        Reparatur = 12
        Adressen = 13
        Architekten = 14
        Artikel = 15
        Interessenten = 16
        Kunden = 17
        Leistungen = 18
        Lieferanten = 19
        StundenVerrechnungsSatz = 20
        Taetigkeiten = 21
        TechnischerPlatz = 22
        Warengruppen = 23
        Aufmassformel = 24
        BLZ = 25
        PLZ = 26
        Vorwahl = 27
        Velvelor = 28
        Dokumente = 29
    End Enum

    ''' <summary>
    ''' Cached connection to the company database, used when the SQL suffix is a company number;
    ''' getDatabaseConnectionSQL reuses it while it is open.
    ''' </summary>
    Private mySQLConnection As New SqlConnection
    ''' <summary>
    ''' Cached connection to the shared database, used when the SQL suffix is empty (Aufmassformel,
    ''' BLZ, PLZ, Vorwahl, Velvelor).
    ''' </summary>
    Private mySQLVelvelorConnection As New SqlConnection

    ''' <summary>
    ''' Edit-table state: it is filled by createNewDataTable while keepCurrentAdapter is True, used
    ''' by UpdateCurrentEditTable and released by closeCurrentEditTable.
    ''' </summary>
    Private myEditConJET As OleDbConnection
    Private myEditDAJet As OleDbDataAdapter
    Private myEditDASql As SqlDataAdapter
    Private myCurrentEditTable As DataTable

    ''' <summary>
    ''' While True, createNewDataTable stores its adapter (and the Jet connection) in the edit
    ''' fields instead of disposing them, and wdExecuteScalar and wdExecuteDelete leave their Jet
    ''' connection open.
    ''' </summary>
    Private keepCurrentAdapter As Boolean = False

    ''' <summary>
    ''' Cache of the whole Firma table from the central Jet file; it is filled once by
    ''' getVelvelorFirmaJet.
    ''' </summary>
    Private myVelvelorFirma As New DataTable
    ''' <summary>
    ''' Firma row whose RecordNr equals MyFirma; getCurrentVelvelorFirmaJet reuses it until the
    ''' company number changes.
    ''' </summary>
    Private myCurrentVelvelorFirma As DataRow

    ''' <summary>
    ''' Company number as text. checkFirma requires it to be non-empty and numeric before it is
    ''' passed to CInt or used in names.
    ''' </summary>
    Private MyFirma As String

    Enum eDatabaseType
        SQL
        Jet
        Undefined
    End Enum

    Private WDDatabaseType As eDatabaseType

    Public Property FirmenNr As String
        Get
            Return MyFirma
        End Get
        Set(value As String)
            MyFirma = value
        End Set
    End Property

    Public ReadOnly Property DatabaseType As eDatabaseType
        Get
            ' Maps the AppSettings enum onto this class's enum on each read. Any other value
            ' leaves the previously stored value in place.
            Select Case AppSettings.DatabaseType
                Case AppSettings.eDatabaseType.Jet
                    WDDatabaseType = eDatabaseType.Jet
                Case AppSettings.eDatabaseType.SQL
                    WDDatabaseType = eDatabaseType.SQL
                Case AppSettings.eDatabaseType.Undefined
                    WDDatabaseType = eDatabaseType.Undefined
            End Select
            Return WDDatabaseType
        End Get
    End Property

    ''' <summary>
    ''' Reads through createDataTable and adds the result to the DataSet under NeuerTabellenName, or
    ''' under Tabelle when that is empty. An existing table of that name is removed first, so Add
    ''' cannot fail on a duplicate name. Returns False, leaving the DataSet untouched, when the read
    ''' fails.
    ''' </summary>
    Public Function createTableInDataSet(ByRef pDataSet As DataSet, Datenbank As eDB, Tabelle As String, pFelder As String, Bedingung As String, Optional NeuerTabellenName As String = "") As Boolean
        Dim myDataTable As DataTable = createDataTable(Datenbank, Tabelle, pFelder, Bedingung, NeuerTabellenName)
        If myDataTable Is Nothing Then
            Return False
        End If
        If pDataSet.Tables.Contains(myDataTable.TableName) Then
            pDataSet.Tables.Remove(myDataTable.TableName)
        End If
        pDataSet.Tables.Add(myDataTable)
        Return True
    End Function

    ''' <summary>
    ''' Erzeugt eine datatable aus der übergebenen dBase Tabelle.
    ''' 
    ''' </summary>
    ''' <param name="pFelder">
    ''' Ist zu übergeben um den Join um die übrigen Tabellen zu erstellen. Die zu lesenden
    ''' Felder können auch ersetzt werden durch die Angabe des kompletten Select Cmd String
    ''' </param>
    ''' <param name="Bedingung"></param>
    ''' <returns>a data table zum EDITIEREN </returns>
    ''' <remarks></remarks>
    Public Function createTableAsCurrentEditTable(Datenbank As eDB, Tabelle As String, Optional pFelder As String = "", _
                                                  Optional Bedingung As String = "", Optional NeuerTabellenName As String = "") As DataTable
        ' Releases the previous adapter first, because the fields below are overwritten by the new
        ' read.
        closeCurrentEditTable()
        ' The flag is on only for this one read, so createNewDataTable keeps this adapter; it is
        ' reset at once so that later reads dispose theirs.
        keepCurrentAdapter = True
        myCurrentEditTable = createDataTable(Datenbank, Tabelle, pFelder, Bedingung, NeuerTabellenName)
        keepCurrentAdapter = False
        Return myCurrentEditTable
    End Function

    ''' <summary>
    ''' Disposes the stored adapters and closes the Jet connection. The SQL connection is the shared
    ''' cached one and stays open for reuse. On the first call, myCurrentEditTable is Nothing, and
    ''' the resulting exception is swallowed by the Catch.
    ''' </summary>
    Public Sub closeCurrentEditTable()
        Try

            If myEditDASql IsNot Nothing Then myEditDASql.Dispose()
            If myEditDAJet IsNot Nothing Then myEditDAJet.Dispose()
            If myEditConJET IsNot Nothing Then myEditConJET.Close()

            ' SQL gibt es nicht

            myCurrentEditTable.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes the edit table back through the adapter kept by createTableAsCurrentEditTable.
    ''' Returns False and shows a message box on any error. Only the Jet path reloads the table
    ''' after writing: it clears and refills it, so the caller sees the stored state. The SQL path
    ''' leaves the rows as they are after Update.
    ''' </summary>
    Public Function UpdateCurrentEditTable() As Boolean
        Dim ret As Boolean = True
        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                Try
                    ' Creating the command builder binds it to the adapter; during Update it
                    ' derives the INSERT, UPDATE and DELETE commands from the adapter's SELECT,
                    ' which therefore needs to return a key column.
                    Dim JetCmdBuiler As New OleDbCommandBuilder(myEditDAJet)
                    myEditDAJet.Update(myCurrentEditTable)
                    myCurrentEditTable.Clear()
                    myEditDAJet.Fill(myCurrentEditTable)
                Catch ex As Exception
                    ret = False
                    MessageBox.Show("Die Werte in Tabelle " & myCurrentEditTable.TableName.ToString & " konnten nicht geschrieben werden." & vbNewLine & _
                                    ex.Message, _
                    "Fehler beim Speichern der Daten (JET)")
                End Try
            Case AppSettings.eDatabaseType.SQL
                Try
                    Dim SqlCmdBuilder As New SqlCommandBuilder(myEditDASql)
                    myEditDASql.Update(myCurrentEditTable)
                Catch ex As Exception
                    ret = False
                    MessageBox.Show("Die Werte in Tabelle " & myCurrentEditTable.TableName.ToString & " konnten nicht geschrieben werden." & vbNewLine & _
                    ex.Message, _
                    "Fehler beim Speichern der Daten (SQL)")
                End Try
        End Select
        Return ret
    End Function

    ''' <summary>
    ''' The caller writes table names in braces, and they are resolved per backend. For example,
    ''' "SELECT * FROM {Kunde}" with eDB.Kunden becomes "SELECT * FROM [Kunde]" under Jet and
    ''' "SELECT * FROM [SKunde_Kunde]" under SQL. The dialect rewrite then runs over the whole
    ''' statement.
    ''' </summary>
    Public Function createDataTableUsingSQLString(Datenbank As eDB, pSQlString As String, NeuerTabellenName As String) As DataTable
        Dim CmdString As String = pSQlString
        ' 1. Change {} to db specific name
        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                CmdString = Replace(CmdString, "{", "[")
                CmdString = Replace(CmdString, "}", "]")
            Case AppSettings.eDatabaseType.SQL
                Dim DBBase As String = "[" & getDBNameBase(Datenbank) & "_"
                CmdString = Replace(CmdString, "{", DBBase)
                CmdString = Replace(CmdString, "}", "]")
        End Select
        CmdString = replaceSQLJetSyntax(CmdString)
        Return createNewDataTable(Datenbank, CmdString, NeuerTabellenName)
    End Function

    ''' <summary>
    ''' Works like createDataTableUsingSQLString, but the caller supplies a separate statement for
    ''' each backend, and no dialect rewrite is applied. With an Undefined backend, the command
    ''' stays empty, and createNewDataTable returns Nothing.
    ''' </summary>
    Public Function createDataTableUsingSQLStringRaw(Datenbank As eDB, cmdstringJET As String, cmdstringSQL As String, NeuerTabellenName As String) As DataTable
        Dim CmdString As String = ""
        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                CmdString = Replace(cmdstringJET, "{", "[")
                CmdString = Replace(CmdString, "}", "]")
            Case AppSettings.eDatabaseType.SQL
                Dim DBBase As String = "[" & getDBNameBase(Datenbank) & "_"
                CmdString = Replace(cmdstringSQL, "{", DBBase)
                CmdString = Replace(CmdString, "}", "]")
        End Select
        Return createNewDataTable(Datenbank, CmdString, NeuerTabellenName)
    End Function

    ''' <param name="pFelder">
    ''' Ist zu übergeben um den Join um die übrigen Tabellen zu erstellen. Die zu lesenden
    ''' Felder werden damit ersetzt durch die Angabe des kompletten Select Cmd String
    ''' </param>
    ''' <param name="Bedingung"></param>

    Public Function createDataTable(Datenbank As eDB, Tabelle As String, Optional pFelder As String = "", Optional Bedingung As String = "", Optional NeuerTabellenName As String = "") As DataTable
        If NeuerTabellenName = "" Then
            NeuerTabellenName = Tabelle
        End If

        ' Only the condition goes through the dialect rewrite; the field list is used as given.
        Dim WhereClause As String = getWhereClause(Bedingung)
        WhereClause = replaceSQLJetSyntax(WhereClause)


        If pFelder = "" Then
            pFelder = "*"
        End If

        Dim CmdString As String = "SELECT " & pFelder & " FROM "
        ' pFelder ist hier kompletter SELECT CMD String ?
        If Not (pFelder.Length < 7 OrElse Not pFelder.Substring(0, 7).ToUpper = "SELECT ") Then
            CmdString = pFelder & " FROM "
        End If

        Dim myCMDString As String = ""
        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                ' For Jet, the bare table name is bracketed inside the file chosen by
                ' getDBNameJET. For SQL, it gets the name part as a prefix: eDB.Kunden with
                ' Tabelle "Kunde" gives "SELECT * FROM SKunde_Kunde WHERE ...".
                myCMDString = CmdString & "[" & Tabelle & "] " & WhereClause
            Case AppSettings.eDatabaseType.SQL
                Dim FirmenTableSuffix As String = getDBNameBase(Datenbank)
                myCMDString = CmdString & FirmenTableSuffix & "_" & Tabelle & " " & WhereClause
        End Select

        Return createNewDataTable(Datenbank, myCMDString, NeuerTabellenName)
    End Function

    ''' <summary>
    ''' Runs a finished statement and returns the filled table renamed to NeuerTabellenName, or
    ''' Nothing on any error or with an Undefined backend. Jet opens a fresh connection to the file
    ''' for each call. SQL uses the cached connection chosen by getDBSuffixSQL.
    ''' </summary>
    Private Function createNewDataTable(Datenbank As eDB, SQLString As String, NeuerTabellenName As String) As DataTable
        Dim myNewDataTable As New DataTable
        createNewDataTable = Nothing

        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                Dim DBName As String = getDBNameJET(Datenbank)
                Dim con As OleDbConnection
                con = getDatabaseConnectionJet(DBName)
                Try
                    Dim cmd As New OleDb.OleDbDataAdapter(SQLString, con)
                    cmd.Fill(myNewDataTable)
                    myNewDataTable.TableName = NeuerTabellenName
                    createNewDataTable = myNewDataTable
                    ' The kept Jet connection stays open, because UpdateCurrentEditTable later
                    ' calls Update and Fill on this adapter.
                    If keepCurrentAdapter Then
                        myEditDAJet = cmd
                        myEditConJET = con
                    Else
                        cmd.Dispose()
                        con.Close()
                    End If
                Catch ex As Exception
                    createNewDataTable = Nothing
                End Try
            Case AppSettings.eDatabaseType.SQL

                Dim execString As String = ""
                Dim SQLDBName As String = ""
                getDBSuffixSQL(Datenbank, SQLDBName) ' Return DB suffix

                Dim con As SqlConnection
                con = getDatabaseConnectionSQL(SQLDBName)
                Try

                    Dim ad As New SqlDataAdapter(SQLString, con)
                    ad.Fill(myNewDataTable)
                    myNewDataTable.TableName = NeuerTabellenName
                    createNewDataTable = myNewDataTable
                    ' Only the adapter is stored for SQL. The connection is the cached one, and it
                    ' stays open whether or not the adapter is kept.
                    If keepCurrentAdapter Then
                        myEditDASql = ad
                    Else
                        ad.Dispose()
                    End If
                Catch ex As Exception
                    createNewDataTable = Nothing
                End Try
        End Select

    End Function

    ''' <summary>
    ''' Writes changes in pDataTable back and returns the number of affected rows, or -1 on failure.
    ''' The SELECT built here is not run for reading; it only lets the command builder derive the
    ''' write commands, so it must name the same table and key as the rows in pDataTable. Unlike
    ''' createDataTable, the Jet table name is not bracketed here, and the condition gets no dialect
    ''' rewrite.
    ''' </summary>
    Public Function updateDataTable(Datenbank As eDB, Tabelle As String, pFelder As String, Bedingung As String, ByRef pDataTable As DataTable) As Integer
        Dim ret As Integer = -1

        If pFelder = "" Then
            pFelder = "*"
        End If

        Dim myCmdString As String
        Dim CmdString As String = "SELECT " & pFelder & " FROM "

        Dim WhereClause As String = getWhereClause(Bedingung)

        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                Dim DBName As String = getDBNameJET(Datenbank)
                Dim con As OleDbConnection
                con = getDatabaseConnectionJet(DBName)
                myCmdString = CmdString & Tabelle & " " & WhereClause
                Try
                    Dim ad As New OleDbDataAdapter(myCmdString, con)
                    Dim JetCmdBuilder As New OleDbCommandBuilder(ad)
                    ret = ad.Update(pDataTable)
                    ad.Dispose()
                    con.Close()
                Catch Ex As Exception
                    con.Close()
                    MessageBox.Show("Die Werte in Tabelle " & Tabelle & " konnten nicht geschrieben werden." & vbNewLine & _
                                    Ex.Message, _
                    "Fehler beim Speichern der Daten (JET)")
                End Try

            Case AppSettings.eDatabaseType.SQL
                Dim con As SqlConnection
                Dim FrimenTableSuffix As String = ""
                Dim SQLDBName As String = ""

                FrimenTableSuffix = getDBNameBase(Datenbank)
                getDBSuffixSQL(Datenbank, SQLDBName) ' Return DB suffix
                con = getDatabaseConnectionSQL(SQLDBName)
                myCmdString = CmdString & FrimenTableSuffix & "_" & Tabelle & " " & WhereClause

                Try
                    Dim ad As New SqlDataAdapter(myCmdString, con)
                    Dim SqlCmdBuilder As New SqlCommandBuilder(ad)
                    ret = ad.Update(pDataTable)
                    ad.Dispose()
                Catch ex As Exception

                End Try

        End Select
        Return ret
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing on error or when no row matches. For
    ''' example, pFeld "Count(*)" with Bedingung "Ort='X'" on eDB.Kunden under SQL runs "SELECT
    ''' Count(*) FROM SKunde_Kunde WHERE Ort='X'".
    ''' </summary>
    Public Function wdExecuteScalar(Datenbank As eDB, Tabelle As String, Optional pFeld As String = "*", Optional Bedingung As String = "") As Object
        Dim WhereClause As String = getWhereClause(Bedingung)

        Dim CmdString = "SELECT " & pFeld & " FROM "
        wdExecuteScalar = Nothing

        Dim myCmdString As String

        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                Dim DBName As String = getDBNameJET(Datenbank)
                Dim con As OleDbConnection
                con = getDatabaseConnectionJet(DBName)
                myCmdString = CmdString & Tabelle & " " & WhereClause
                Try
                    Dim cmd As New OleDbCommand(myCmdString, con)
                    wdExecuteScalar = cmd.ExecuteScalar()
                    ' The Jet connection is closed unless an edit read is in progress.
                    If Not keepCurrentAdapter Then
                        con.Close()
                    End If
                Catch ex As Exception
                    wdExecuteScalar = Nothing
                    If Not keepCurrentAdapter Then
                        con.Close()
                    End If
                End Try
            Case AppSettings.eDatabaseType.SQL
                Dim DBbase As String = getDBNameBase(Datenbank)
                Dim Firma As String = ""
                Dim con As SqlConnection
                getDBSuffixSQL(Datenbank, Firma)
                con = getDatabaseConnectionSQL(Firma)

                myCmdString = CmdString & DBbase & "_" & Tabelle & " " & WhereClause
                Try
                    Dim cmd As New SqlCommand(myCmdString, con)
                    wdExecuteScalar = cmd.ExecuteScalar()
                Catch ex As Exception
                    wdExecuteScalar = Nothing
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Returns the number of deleted rows, or -1 on error. An empty Bedingung gives no WHERE
    ''' clause, so every row of the table is deleted.
    ''' </summary>
    Public Function wdExecuteDelete(Datenbank As eDB, Tabelle As String, Bedingung As String) As Integer

        Dim WhereClause As String = getWhereClause(Bedingung)
        Dim CmdString = "DELETE FROM "
        wdExecuteDelete = -1

        Dim myCmdString As String

        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                Dim DBName As String = getDBNameJET(Datenbank)
                Dim con As OleDbConnection
                con = getDatabaseConnectionJet(DBName)
                myCmdString = CmdString & Tabelle & " " & WhereClause
                Try
                    Dim cmd As New OleDbCommand(myCmdString, con)
                    wdExecuteDelete = cmd.ExecuteNonQuery()
                    If Not keepCurrentAdapter Then
                        con.Close()
                    End If
                Catch ex As Exception
                    If Not keepCurrentAdapter Then
                        con.Close()
                    End If
                End Try
            Case AppSettings.eDatabaseType.SQL
                Dim DBbase As String = getDBNameBase(Datenbank)
                Dim Firma As String = ""
                Dim con As SqlConnection
                getDBSuffixSQL(Datenbank, Firma)
                con = getDatabaseConnectionSQL(Firma)

                myCmdString = CmdString & DBbase & "_" & Tabelle & " " & WhereClause
                Try
                    Dim cmd As New SqlCommand(myCmdString, con)
                    wdExecuteDelete = cmd.ExecuteNonQuery()
                Catch ex As Exception
                End Try
        End Select
    End Function

    ''' <summary>
    ''' Adapts function names and wildcards to the active backend. Now() and GetDate() are swapped
    ''' case-insensitively in either direction. For SQL, asterisks next to a quote become %, but
    ''' only when "like" occurs after the first character: "Name LIKE '*mei*'" becomes "Name LIKE
    ''' '%mei%'", while an asterisk in "SELECT *" is kept.
    ''' </summary>
    Private Function replaceSQLJetSyntax(sqlString As String) As String
        If sqlString.Length = 0 Then
            Return sqlString
        End If
        Select Case AppSettings.DatabaseType
            Case AppSettings.eDatabaseType.Jet
                sqlString = Replace(sqlString, "GetDate()", "Now()", , , CompareMethod.Text)
            Case AppSettings.eDatabaseType.SQL
                sqlString = Replace(sqlString, "Now()", "GetDate()", , , CompareMethod.Text)
                If sqlString.ToLower.IndexOf("like") > 0 Then
                    sqlString = Replace(sqlString, "'*", "'%")
                    sqlString = Replace(sqlString, "*'", "%'")
                End If

        End Select
        Return sqlString
    End Function

    ''' <summary>
    ''' Trims the condition and adds "WHERE " unless it already starts with WHERE or ORDER BY, in
    ''' any case. For example, "Nr=5" becomes "WHERE Nr=5", "order by Name" stays as it is, and an
    ''' empty or blank value gives "".
    ''' </summary>
    Private Function getWhereClause(Bedingung As String) As String
        Dim WhereClause As String = Trim(Bedingung)

        If WhereClause.Length > 0 Then
            If Not Left(WhereClause, 5).ToUpper = "WHERE" Then
                If Not Left(WhereClause, 8).ToUpper = "ORDER BY" Then
                    WhereClause = "WHERE " & WhereClause
                End If
            End If
        End If

        Return WhereClause
    End Function

    ''' <summary>
    ''' Opens a new connection to the given file on each call. If opening fails, a message box is
    ''' shown and the closed connection is still returned, so the caller's command fails inside its
    ''' own Catch.
    ''' </summary>
    Public Function getDatabaseConnectionJet(dbName As String) As OleDbConnection

        Dim con As New OleDbConnection("Provider=Microsoft.Jet.OleDB.4.0;Data Source=" & dbName)
        Try
            con.Open()
        Catch ex As Exception
            MessageBox.Show("Die Verbindung zur Access Datenbank konnte nicht hergestellt werden: " & _
                            ex.Message & vbNewLine & dbName)
        End Try
        Return con
    End Function

    ''' <summary>
    ''' Reads the column named by the name part from the current Firma row, which holds the path of
    ''' that company's Jet file. Returns "" when there is no row or no such column.
    ''' </summary>
    Private Function getDBNameFromVelvelorFirmaJet(DatabaseName As String) As String
        Dim DBName As String = ""
        Dim myWindRow As DataRow = getCurrentVelvelorFirmaJet(False)
        Try
            DBName = myWindRow.Item(DatabaseName).ToString
        Catch ex As Exception
            DBName = ""
        End Try

        Return DBName
    End Function

    ''' <summary>
    ''' Returns the Firma row whose RecordNr equals the company number, compared as integers, so "7"
    ''' and "007" both match 7. The cached row is reused unless refresh is set or the number
    ''' changed. Returns Nothing when checkFirma fails or no row matches.
    ''' </summary>
    Private Function getCurrentVelvelorFirmaJet(Optional refresh As Boolean = False) As DataRow
        getCurrentVelvelorFirmaJet = Nothing
        If Not checkFirma() Then
            Exit Function
        End If
        If Not myCurrentVelvelorFirma Is Nothing And Not refresh Then
            If CInt(myCurrentVelvelorFirma.Item("RecordNr")) = CInt(MyFirma) Then Return myCurrentVelvelorFirma
        End If
        Dim WDTable As DataTable = getVelvelorFirmaJet(refresh)
        For Each row As DataRow In WDTable.Rows
            If CInt(row.Item("RecordNr")) = CInt(MyFirma) Then
                myCurrentVelvelorFirma = row
                getCurrentVelvelorFirmaJet = row
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Loads the Firma table from velvelor.mdb in the Daten folder below VelvelorPathServer, which
    ''' must therefore end with a path separator. The table is loaded once and then reused while it
    ''' has rows, unless refresh is set. Errors are swallowed, and the possibly empty table is
    ''' returned.
    ''' </summary>
    Private Function getVelvelorFirmaJet(Optional refresh As Boolean = False) As DataTable
        getVelvelorFirmaJet = Nothing
        If myVelvelorFirma.Rows.Count > 0 And Not refresh Then Return myVelvelorFirma
        Dim MyPathDetail As String = "Provider=Microsoft.Jet.OleDB.4.0;Data Source=" & AppSettings.VelvelorPathServer & "Daten\velvelor.mdb"
        Dim con As New OleDbConnection(MyPathDetail)

        Try
            con.Open()
            Dim sqlCmdString = "SELECT * FROM Firma"
            Dim cmd As New OleDbDataAdapter(sqlCmdString, con)
            myVelvelorFirma.Dispose()
            cmd.Fill(myVelvelorFirma)
        Catch ex As Exception
        Finally
            con.Close()
        End Try
        Return myVelvelorFirma
    End Function


    ''' <summary>
    ''' An empty Firma selects the shared database "Velvelor"; any other value selects "Velvelor"
    ''' plus that value, for example "Velvelor007". An open cached connection is returned as it is,
    ''' whichever database it was opened on. Otherwise a new one is built from the AppSettings
    ''' credentials and stored, even if opening failed, so the next call tries again because its
    ''' state is not Open.
    ''' </summary>
    Public Function getDatabaseConnectionSQL(Firma As String) As SqlConnection
        Dim myConnection As SqlConnection

        ' Special case
        If Firma = "" Then
            myConnection = mySQLVelvelorConnection
        Else
            myConnection = mySQLConnection
        End If

        If myConnection IsNot Nothing Then
            If myConnection.State = ConnectionState.Open Then
                getDatabaseConnectionSQL = myConnection
                Exit Function
            Else
                Try
                    myConnection.Close()
                Catch ex As Exception
                End Try
            End If
        End If

        ' create new connection
        myConnection = New SqlConnection("Server='" & AppSettings.SQLServerName & _
                                         "';" & _
                                         "User='" & AppSettings.SQLUserName & "';" & _
                                         "pwd='" & AppSettings.SQLPassword & "';" & _
                                         "Database='Velvelor" & Firma & "';" & _
                                         "Integrated Security='false';Connect Timeout=30")
        Try
            myConnection.Open()
        Catch ex As Exception
            MessageBox.Show("Die Verbindung zur SQL Datenbank konnte nicht hergestellt werden: " & _
                            ex.Message)
        End Try

        If Firma = "" Then
            mySQLVelvelorConnection = myConnection
        Else
            mySQLConnection = myConnection
        End If
        getDatabaseConnectionSQL = myConnection
    End Function

    ' Restart switch
    Public Function SetDistinctDBConnection(ServerName As String, UserName As String, pw As String, FirmaNr As Integer) As Boolean
        Dim FStr As String = Format(FirmaNr, "000")

        If Not mySQLConnection Is Nothing Then
            Try
                mySQLConnection.Close()
            Catch ex As Exception

            End Try
        End If
        Dim newConnection As New SqlConnection("Server='" & ServerName & _
                                               "';" & _
                                               "User='" & UserName & "';" & _
                                               "pwd='" & pw & "';" & _
                                               "Database='Velvelor" & FStr & "';" & _
                                               "Integrated Security='false';Connect Timeout=30")
        Try
            newConnection.Open()
        Catch ex As Exception
            MessageBox.Show("Die Verbindung zur SQL Datenbank konnte nicht hergestellt werden: " & _
                            ex.Message)
            SetDistinctDBConnection = False
            Exit Function
        End Try
        mySQLConnection = newConnection
        Return True
    End Function

#Region "HelperProcedures"

    ''' <summary>
    ''' Resolves a Jet file path in one of three ways. It reads the company's path from the Firma
    ''' row and swaps its drive letter; it builds a fixed pattern with a three-digit extension,
    ''' where ABI for company 7 gives "&lt;VelvelorPathServer&gt;Daten\cdABI.007"; or it uses the
    ''' central file. BLZ, PLZ, Vorwahl and any unlisted member show a message and return "".
    ''' </summary>
    Private Function getDBNameJET(db As eDB) As String
        Dim ABIPath As String = ""

        Dim BaseName As String = getDBNameBase(db)
        Try
            Select Case db
                Case eDB.Firmen, eDB.Nachkalkulation,
                    eDB.Projekt, eDB.Reparatur, eDB.Adressen, _
                    eDB.Architekten, eDB.Artikel, eDB.Interessenten, _
                    eDB.Kunden, eDB.Leistungen, eDB.Lieferanten

                    ABIPath = getDBNameFromVelvelorFirmaJet(BaseName)
                    changeVelvelorDrive(ABIPath)
                Case eDB.Projektleistungen
                    ' This database has no path column of its own, so its file name is derived
                    ' from the project path by a case-insensitive replacement, for example
                    ' "...\cdProjek.007" becomes "...\CDPleist.007". Warengruppen below is derived
                    ' from the SLeist path in the same way.
                    ABIPath = getDBNameFromVelvelorFirmaJet("Projek")
                    ABIPath = Replace(ABIPath, "cdProjek", "CDPleist", , , CompareMethod.Text)
                    changeVelvelorDrive(ABIPath)
                Case eDB.Warengruppen
                    ABIPath = getDBNameFromVelvelorFirmaJet("SLeist")
                    ABIPath = Replace(ABIPath, "CDSLeist", "CDWaren", , , CompareMethod.Text)
                    changeVelvelorDrive(ABIPath)
                Case eDB.BLZ, eDB.PLZ, eDB.Vorwahl
                    MessageBox.Show("Aktuelle Version - PLZ, BLZ, Vorwahl noch nicht verfügbar. Bitte Pfad konfigurieren")
                Case eDB.ABI, eDB.Bestellung, eDB.Inventur, eDB.Kassenbuch, _
                    eDB.Lager, eDB.OP, eDB.RechnungsAusgbangsbuch, eDB.StundenVerrechnungsSatz, _
                    eDB.Taetigkeiten, eDB.TechnischerPlatz, eDB.Aufmassformel, eDB.Dokumente
                    ABIPath = AppSettings.VelvelorPathServer & "Daten\cd" & BaseName & "." & Format(CInt(MyFirma), "000")
                Case eDB.Velvelor
                    ABIPath = AppSettings.VelvelorPathServer & "Daten\Velvelor.mdb"
                Case Else
                    MessageBox.Show("Fehler: Eintrag unvollständig in Select Case" & vbNewLine & _
                                    "getDBNameJET - Zuordnung fehlt für <" & db.ToString & "> ", "Fehler")
            End Select
        Catch ex As Exception
        End Try
        Return ABIPath
    End Function

    ''' <summary>
    ''' Sets Firma to the SQL database suffix. It is "" for the tables held in the shared database.
    ''' Otherwise it is the company number, kept when it has three characters and padded with zeros
    ''' when shorter, so "7" gives "007". Returns False, leaving Firma unchanged, when checkFirma
    ''' fails.
    ''' </summary>
    Private Function getDBSuffixSQL(db As eDB, ByRef Firma As String) As Boolean
        If Not checkFirma() Then
            Return False
        End If

        Select Case db
            Case eDB.Aufmassformel, eDB.BLZ, eDB.PLZ, eDB.Vorwahl, eDB.Velvelor
                Firma = ""
            Case Else
                ' Firmennummer muss in SQL Name vorkommen
                If MyFirma.Length = 3 Then
                    Firma = MyFirma
                Else
                    Firma = Format(CInt(MyFirma), "000")
                End If
        End Select
        Return True
    End Function

    ' gemeinsamer Namensteil
    Private Function getDBNameBase(db As eDB) As String
        Dim listBases() As String = {
            "ABI",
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

        Dim DBName As String
        Dim BaseName As String
        ' The array order matches eDB 0 to 29; eDB.Keine (-1) raises an index exception here.
        BaseName = listBases(db)
        DBName = BaseName

        getDBNameBase = DBName
    End Function

    ' Globale Variable Firma wird getestet
    Private Function checkFirma() As Boolean
        checkFirma = True

        If String.IsNullOrEmpty(MyFirma) Then
            MessageBox.Show("Bitte wählen Sie ein Firma aus.", _
                            "Firma nicht bekannt", MessageBoxButtons.OK)
            checkFirma = False
        ElseIf Not IsNumeric(MyFirma) Then
            MessageBox.Show("Firma kann nicht zugeornet werden . Index: " & MyFirma.ToString, _
                            "Firma nicht bekannt", MessageBoxButtons.OK)
            checkFirma = False
        End If

    End Function

    ''' <summary>
    ''' Swaps the first character of the path, the drive letter, for that of VelvelorPathServer. For
    ''' example, "D:\Daten\cdSKunde.007" with server path "K:\App\" becomes "K:\Daten\cdSKunde.007".
    ''' For an empty path, Substring throws, and the path is left unchanged.
    ''' </summary>
    Private Sub changeVelvelorDrive(ByRef PathFile As String)
        Try
            Dim newPathFile As String = AppSettings.VelvelorPathServer.Substring(0, 1) & Trim(PathFile).Substring(1)
            PathFile = newPathFile
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds OR-joined LIKE conditions over comma-separated field names, for use as a Bedingung. A
    ''' leading asterisk becomes %, a trailing one is dropped because % is always appended, and
    ''' single quotes are doubled. For example, felder "Name, Ort" with "*mei" gives "Name Like
    ''' '%mei%' OR Ort Like '%mei%'". An empty search term gives "Like '%'" for each field.
    ''' </summary>
    Public Function BuildSearchString(felder As String, suchbegriff As String) As String
        BuildSearchString = ""
        Dim SearchString As String = ""
        Dim query As String = suchbegriff
        If query.Length > 0 Then
            If query.Substring(0, 1) = "*" Then
                query = "%" & query.Substring(1)
            End If
            If query.Substring(query.Length - 1) = "*" Then
                query = query.Substring(0, query.Length - 1)
            End If
        End If
        query = query.Replace("'", "''")

        Dim strg() As String = felder.Split(","c)
        For idx As Integer = 0 To strg.GetLength(0) - 1
            SearchString &= Trim(strg(idx)) & " Like '" & query & "%' OR "
        Next
        ' Removes the trailing " OR " of four characters; the guard skips this only when nothing
        ' was appended.
        If SearchString.Length > 5 Then
            SearchString = SearchString.Substring(0, SearchString.Length - 4)
        End If
        Return SearchString
    End Function

End Class
