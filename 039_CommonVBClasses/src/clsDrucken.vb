' Reads employee lists and user rights from either a Jet database file or SQL Server, chosen on
' each call by AppSettings.DatabaseType. getDBNameJET, getTableName and getSQLString supply the
' file names, table names and query text for the active backend. CreateDataTableMitarbeiter and
' getUserRight open connections through the getDatabaseConnection methods and fill DataTables.
' Four connection fields are shared state: one company and one main database connection for each
' backend. SQL connections are reused while they are open on the right database, while Jet
' connections are disposed and rebuilt on every call.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class clsDrucken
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
        Mitarbeiter
    End Enum

    ''' <summary>
    ''' getDatabaseConnectionSQL fills this field for a non-empty company number.
    ''' mySQLVelvelorConnection holds the connection for an empty company number.
    ''' </summary>
    Private mySQLConnection As New SqlConnection
    Private mySQLVelvelorConnection As New SqlConnection
    ''' <summary>
    ''' Jet connection to the company employee file, disposed and replaced on each
    ''' CreateDataTableMitarbeiter call.
    ''' </summary>
    Private myJETConnection As OleDbConnection
    ''' <summary>
    ''' Jet connection to the main database file, disposed and replaced on each getUserRight call.
    ''' </summary>
    Private myJETVelvelorConnection As OleDbConnection

    Private MyCDFormular As clsEintragCDFormular

    Public Property EintragCDFormular() As clsEintragCDFormular
        Get
            Return MyCDFormular
        End Get
        Set(ByVal value As clsEintragCDFormular)
            MyCDFormular = value
        End Set
    End Property

    ''' <summary>
    ''' Runs SQLString, such as the "Mitarbeiter" text from getSQLString, against the company
    ''' database. Returns a table named "Mitarbeiter" with an added StatusText column. FillSchema
    ''' runs before Fill so the columns carry the source types and key. Query errors are caught
    ''' without a message, and the table keeps whatever was filled, so the result is never Nothing.
    ''' </summary>
    Public Function CreateDataTableMitarbeiter(ByVal SQLString As String, ByVal TabellenName As String) As DataTable
        Dim myOleDbCommand As OleDbCommand
        Dim myOleDbDataAdapter As OleDbDataAdapter
        Dim mySqlDataAdapter As SqlDataAdapter

        Dim CDSMitarb_Liste As New DataTable
        ' JET Datenbank
        If AppSettings.DatabaseType = eDatabaseType.Jet Then
            ' The previous connection is disposed before the field is replaced, so this object
            ' holds at most one Jet employee connection.
            If myJETConnection IsNot Nothing Then
                myJETConnection.Dispose()
            End If
            myJETConnection = getDatabaseConnectionJet(getDBNameJET("Mitarbeiter"))
            Try
                ' getDatabaseConnectionJet has already tried to open the connection. If that
                ' failed, this second Open throws into the Catch and the table stays empty.
                If myJETConnection.State = ConnectionState.Closed Then
                    myJETConnection.Open()
                End If
                myOleDbCommand = New OleDbCommand(SQLString, myJETConnection)
                myOleDbDataAdapter = New OleDbDataAdapter(myOleDbCommand)

                CDSMitarb_Liste.TableName = "Mitarbeiter"
                ' Spaltenbeschreibung ist jetzt vorhanden
                myOleDbDataAdapter.FillSchema(CDSMitarb_Liste, SchemaType.Source)
                ' Zeilen füllen
                myOleDbDataAdapter.Fill(CDSMitarb_Liste)
            Catch ex As Exception
            End Try
        ElseIf AppSettings.DatabaseType = eDatabaseType.Sql Then
            ' The SQL path uses the company database Velvelor<FirmenNr>, reusing the cached
            ' connection when it is still open.
            mySQLConnection = getDatabaseConnectionSQL(AppSettings.FirmenNr)

            ' This Open lies outside the Try, so a connection that getDatabaseConnectionSQL could
            ' not open makes this method throw to its caller.
            If mySQLConnection.State = ConnectionState.Closed Then
                mySQLConnection.Open()
            End If
            Try
                mySqlDataAdapter = New SqlDataAdapter(SQLString, mySQLConnection)

                CDSMitarb_Liste.TableName = "Mitarbeiter"
                ' Spaltenbeschreibung ist jetzt vorhanden
                mySqlDataAdapter.FillSchema(CDSMitarb_Liste, SchemaType.Source)
                ' Zeilen füllen
                mySqlDataAdapter.Fill(CDSMitarb_Liste)
            Catch ex As Exception
            End Try

        End If

        'Spalte StatusText (Enum statt Zahl) erzeugen
        Try
            ' If the query already returned a StatusText column, Add throws and the whole loop is
            ' skipped.
            CDSMitarb_Liste.Columns.Add("StatusText")
            For Each mRow As DataRow In CDSMitarb_Liste.Rows
                ' Status is compared as text against numeric cases, so "3" becomes "Azubi". Values
                ' outside 0 to 10 leave StatusText empty. A non-numeric Status raises a conversion
                ' error that ends the loop for all remaining rows.
                Select Case mRow("Status").ToString
                    Case 0 : mRow("StatusText") = "Arbeiter"
                    Case 1 : mRow("StatusText") = "techn. Leiter"
                    Case 2 : mRow("StatusText") = "Bauleiter"
                    Case 3 : mRow("StatusText") = "Azubi"
                    Case 4 : mRow("StatusText") = "Angestellter"
                    Case 5 : mRow("StatusText") = "Meister"
                    Case 6 : mRow("StatusText") = "Vorarbeiter"
                    Case 7 : mRow("StatusText") = "Facharbeiter"
                    Case 8 : mRow("StatusText") = "Helfer"
                    Case 9 : mRow("StatusText") = "Kolonnenführer"
                    Case 10 : mRow("StatusText") = "Leiharbeiter"
                End Select

            Next
        Catch ex As Exception

        End Try
        Return CDSMitarb_Liste
    End Function

    ''' <summary>
    ''' Tries to open a Jet 4.0 OLE DB connection to dbName. On failure it shows the path in a
    ''' message box and still returns the closed connection, so callers check State. The caller owns
    ''' the result and must dispose it.
    ''' </summary>
    Public Function getDatabaseConnectionJet(ByVal dbName As String) As OleDbConnection
        Dim mOleConnection As New OleDbConnection("Provider=Microsoft.Jet.OleDB.4.0;Data Source=" & dbName)

        Try
            If mOleConnection.State = ConnectionState.Closed Then
                mOleConnection.Open()
            End If
        Catch ex As Exception
            MessageBox.Show("Die Verbindung zur Access Datenbank konnte nicht hergestellt werden: " & ex.Message _
                & vbCrLf & dbName)
        End Try

        Return mOleConnection

    End Function

    ''' <summary>
    ''' An empty Firma selects the main database "Velvelor"; otherwise the database is "Velvelor" plus
    ''' Firma, e.g. Firma "12" gives Velvelor12. An open cached connection to that database is returned as is; any
    ''' other state builds a new one.
    ''' </summary>
    Public Function getDatabaseConnectionSQL(Firma As String) As SqlConnection

        Dim mSqlConnection As SqlConnection
        If Firma = "" Then
            mSqlConnection = mySQLVelvelorConnection
        Else
            mSqlConnection = mySQLConnection
        End If

        If mSqlConnection IsNot Nothing Then
            ' Reuse needs an open state and a matching database name, compared without regard to
            ' case. Example: a cached open connection to Velvelor12 requested with Firma "13" is
            ' closed and replaced by one to Velvelor13.
            If mSqlConnection.State = ConnectionState.Open AndAlso String.Equals(mSqlConnection.Database, "Velvelor" & Firma, StringComparison.OrdinalIgnoreCase) Then
                Return mSqlConnection
            Else
                Try
                    mSqlConnection.Close()
                Catch ex As Exception

                End Try

            End If
        End If

        ' Every value sits in single quotes, so apostrophes in the user name and password are
        ' doubled to keep them inside their quotes. Example: a user O'Neil is written as
        ' 'O''Neil'.
        mSqlConnection = New SqlConnection("Server='" + AppSettings.SQLServerName + "';User='" + Replace(AppSettings.SQLUserName, "'", "''") + "';Password='" + Replace(AppSettings.SQLPassword, "'", "''") + "';Database='Velvelor" + Firma + "';Integrated Security='False';Connect Timeout=30")

        Try
            mSqlConnection.Open()
        Catch ex As Exception
            ' On failure only a message box appears. The closed connection is still cached and
            ' returned, and the next call rebuilds it.
            MessageBox.Show("Die Verbindung zur SQL Datenbank konnte nicht hergestellt werden: " & ex.Message)

        End Try
        ' Storing the connection back in the field for its Firma lets the next call for the same
        ' database reuse it.
        If Firma = "" Then
            mySQLVelvelorConnection = mSqlConnection
        Else
            mySQLConnection = mSqlConnection
        End If
        Return mSqlConnection

    End Function

    ''' <summary>
    ''' VelvelorPathServer must end with a backslash because "Daten\" is appended directly. Example:
    ''' "H:\Velvelor\" with FirmenNr "01" gives "H:\Velvelor\Daten\CDSMitarb.01". An unknown pAufruf
    ''' returns "".
    ''' </summary>
    Public Function getDBNameJET(ByVal pAufruf As String) As String
        Dim mstrDBPath As String = ""
        Select Case pAufruf
            Case "Mitarbeiter"
                mstrDBPath = AppSettings.VelvelorPathServer & "Daten\CDSMitarb." & AppSettings.FirmenNr
            Case "Velvelor"
                mstrDBPath = AppSettings.VelvelorPathServer & "Daten\Velvelor.mdb"
        End Select
        Return (mstrDBPath)

    End Function

    ''' <summary>
    ''' Maps a logical name to the table name of the active backend. For example,
    ''' "MitarbeiterStammdaten" gives "SMitarb_Stammdaten" on SQL and "Stammdaten" on Jet. An
    ''' unknown name or backend gives "".
    ''' </summary>
    Public Function getTableName(ByVal pAufruf As String) As String
        Dim mstrTable As String = ""
        Select Case pAufruf
            Case "MitarbeiterStammdaten"
                Select Case AppSettings.DatabaseType
                    Case eDatabaseType.Sql : mstrTable = "SMitarb_Stammdaten"
                    Case eDatabaseType.Jet : mstrTable = "Stammdaten"
                End Select
            Case "VelvelorPasswd"
                Select Case AppSettings.DatabaseType
                    Case eDatabaseType.Sql : mstrTable = "Velvelor_Passwd"
                    Case eDatabaseType.Jet : mstrTable = "Passwd"
                End Select
        End Select
        Return (mstrTable)

    End Function

    ''' <summary>
    ''' pstrWHERE is used only for "VelvelorPasswd" and pstrOrder only for "Mitarbeiter". An unknown
    ''' order value adds no ORDER BY, and an unknown pAufruf returns "".
    ''' </summary>
    Public Function getSQLString(ByVal pAufruf As String, ByVal pstrWHERE As String, ByVal pstrOrder As String) As String
        Dim mstrSQL As String = ""
        Select Case pAufruf
            Case "Mitarbeiter"

                ' basierend auf der gewählten Einstellung wird die SQL-Abfrage zusammengebaut
                ' Bei 'SQL'-Auswahl: Liest die Firmendatenbank von Velvelor

                If AppSettings.DatabaseType = eDatabaseType.Jet Then
                    ' The inner join keeps only employees that have a wage row. Recordnr and
                    ' Nummer of the wage table are aliased so they stay distinct from same-named
                    ' columns that Stammdaten.* brings.
                    mstrSQL = "SELECT Stammdaten.*, Lohndaten.Recordnr as LohnRecNr, Lohndaten.Nummer as LohnNummer, Lohndaten.StdLohnAkt, Lohndaten.StdLohnBisher, Lohndaten.StdLohnBisherGueltigBis, Lohndaten.StdLohnNeu, Lohndaten.StdLohnNeuGueltigAb, Lohndaten.Praemienlohn, Lohndaten.Gehalt FROM Stammdaten INNER JOIN Lohndaten ON Stammdaten.Nummer=Lohndaten.Nummer"

                    Select Case pstrOrder
                        Case "MitarbeiterNr"
                            mstrSQL = mstrSQL & " ORDER BY Stammdaten.Nummer"
                        Case "Name"
                            mstrSQL = mstrSQL & " ORDER BY Stammdaten.Name1"
                    End Select
                ElseIf AppSettings.DatabaseType = eDatabaseType.Sql Then
                    mstrSQL = "SELECT SMitarb_Stammdaten.*,SMitarb_Lohndaten.Recordnr as LohnRecNr, SMitarb_Lohndaten.Nummer as LohnNummer, SMitarb_Lohndaten.StdLohnAkt, SMitarb_Lohndaten.StdLohnBisher, SMitarb_Lohndaten.StdLohnBisherGueltigBis, SMitarb_Lohndaten.StdLohnNeu, SMitarb_Lohndaten.StdLohnNeuGueltigAb, SMitarb_Lohndaten.Praemienlohn, SMitarb_Lohndaten.Gehalt FROM SMitarb_Stammdaten INNER JOIN SMitarb_Lohndaten ON SMitarb_Stammdaten.Nummer=SMitarb_Lohndaten.Nummer"
                    Select Case pstrOrder
                        Case "MitarbeiterNr"
                            mstrSQL = mstrSQL & " ORDER BY SMitarb_Stammdaten.Nummer"
                        Case "Name"
                            mstrSQL = mstrSQL & " ORDER BY SMitarb_Stammdaten.Name1"
                    End Select
                End If


            Case "VelvelorPasswd"
                If AppSettings.DatabaseType = eDatabaseType.Jet Then
                    mstrSQL = "SELECT * FROM Passwd"
                ElseIf AppSettings.DatabaseType = eDatabaseType.Sql Then
                    mstrSQL = "SELECT * FROM Velvelor_Passwd"
                End If
                ' pstrWHERE is appended as it stands and must not be Nothing, since its Length is
                ' read. Example: "Nummer=7" gives "SELECT * FROM Passwd WHERE Nummer=7" on Jet.
                If pstrWHERE.Length > 0 Then
                    mstrSQL = mstrSQL & " WHERE " & pstrWHERE
                End If
        End Select

        Return (mstrSQL)

    End Function

    ''' <summary>
    ''' Reads the password row of AppSettings.BenutzerNr from the main database and returns the
    ''' Boolean column that pRecht selects. An unknown right, a missing row or a failed query gives
    ''' False. Errors are shown in message boxes instead of being thrown, except for the uncaught
    ''' SQL Open.
    ''' </summary>
    Public Function getUserRight(ByVal pRecht As String) As Boolean
        Dim myOleDbCommand As OleDbCommand
        Dim myOleDbDataAdapter As OleDbDataAdapter
        Dim mySqlDataAdapter As SqlDataAdapter
        Dim myUserRightTable As New DataTable
        Dim mboReturnValue As Boolean = False

        ' JET Datenbank
        If AppSettings.DatabaseType = eDatabaseType.Jet Then
            If myJETVelvelorConnection IsNot Nothing Then
                myJETVelvelorConnection.Dispose()
            End If
            myJETVelvelorConnection = getDatabaseConnectionJet(getDBNameJET("Velvelor"))
            Try
                If myJETVelvelorConnection.State = ConnectionState.Closed Then
                    myJETVelvelorConnection.Open()
                End If
                ' The user number goes straight into the filter, so BenutzerNr 7 gives "WHERE
                ' Nummer=7".
                myOleDbCommand = New OleDbCommand(getSQLString("VelvelorPasswd", "Nummer=" & AppSettings.BenutzerNr, ""), myJETVelvelorConnection)
                myOleDbDataAdapter = New OleDbDataAdapter(myOleDbCommand)

                myUserRightTable.TableName = getTableName("VelvelorPasswd")
                myOleDbDataAdapter.FillSchema(myUserRightTable, SchemaType.Source)

                myOleDbDataAdapter.Fill(myUserRightTable)
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & ex.Source, MsgBoxStyle.Information, "Fehler")
            End Try
        ElseIf AppSettings.DatabaseType = eDatabaseType.Sql Then
            ' Rights live in the main Velvelor database, so the empty company number is passed, not
            ' FirmenNr.
            mySQLVelvelorConnection = getDatabaseConnectionSQL("")
            ' As in CreateDataTableMitarbeiter, this Open is outside the Try, so a failed
            ' connection throws to the caller.
            If mySQLVelvelorConnection.State = ConnectionState.Closed Then
                mySQLVelvelorConnection.Open()
            End If
            Try
                mySqlDataAdapter = New SqlDataAdapter(getSQLString("VelvelorPasswd", "Nummer=" & AppSettings.BenutzerNr, ""), mySQLVelvelorConnection)

                myUserRightTable.TableName = getTableName("VelvelorPasswd")
                mySqlDataAdapter.FillSchema(myUserRightTable, SchemaType.Source)
                mySqlDataAdapter.Fill(myUserRightTable)
            Catch ex As Exception
                MessageBox.Show(ex.Message & vbCrLf & ex.Source, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
            End Try
        End If

        Try
            ' With several matching rows the last one decides. A DBNull in the chosen column
            ' raises a conversion error, which is shown, and the value read so far is returned.
            For Each mRowUserRight As DataRow In myUserRightTable.Rows
                Select Case pRecht
                    Case "MitarbeiterEinsehen"

                        mboReturnValue = mRowUserRight("AufrufMitarbeiterEinsehen")
                    Case "MitarbeiterVerwalten"

                        mboReturnValue = mRowUserRight("AufrufMitarbeiter")
                End Select

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.Source, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        End Try

        getUserRight = mboReturnValue


    End Function

    ''' <summary>
    ''' Returns the values of the first section whose header matches Application without regard to
    ''' case, each followed by ";". Example: section "[Liste]" with lines "1=Name,H:\F\a.rpt,x" and
    ''' "2=Ort,H:\F\b.rpt,y", read with "liste", gives "Name,H:\F\a.rpt,x;Ort,H:\F\b.rpt,y;". A
    ''' missing file or section gives "".
    ''' </summary>
    Public Function ReadListenIni(ByVal FileName As String, ByVal Application As String) As String
        Dim strValues As String = ""
        Try
            Dim sr As New System.IO.StreamReader(FileName)
            Dim line As String = sr.ReadLine
            Dim strSection As String = Application.ToUpper

            While Not line Is Nothing
                ' The header must match exactly after upper-casing, so spaces around it prevent a
                ' match.
                If line.ToUpper = "[" & strSection & "]" Then
                    line = sr.ReadLine
                    While Not line Is Nothing
                        ' A line without "=" has IndexOf -1, so the whole line is kept. An empty
                        ' line adds a lone ";".
                        strValues = strValues & line.Substring(line.IndexOf("=") + 1) & ";"
                        line = sr.ReadLine
                        ' Reading stops before the next line starting with "[". The outer Exit
                        ' While then ends the scan, so later sections with the same name are
                        ' ignored.
                        If line IsNot Nothing AndAlso line.StartsWith("[") Then Exit While
                    End While
                    Exit While
                Else
                    line = sr.ReadLine
                End If
            End While
            sr.Close()

        Catch ex As System.IO.FileNotFoundException
        Catch ex As Exception
        End Try
        Return strValues

    End Function

End Class
