' Runs SQL text against either a Jet file database over OLE DB or a SQL Server database, chosen by
' AppSettings.DatabaseTyp, and reads or stores RTF picture notes on SQL Server. DBInsert, DBUpdate
' and the three GetDataText methods get their connection string from GetDatabaseConnectionString.
' For Jet, that method resolves a file path through GetJETDBPath, which reads the path from the
' FIRMA table of Velvelor.mdb and passes it through ChangeDriveForJETDB. Each call opens its own
' connection and closes it in a Finally block or a Using block. Apart from
' SetDataRTFNotizenBildDoku, errors are shown in a message box and swallowed, so the caller gets
' Nothing, an empty string or no sign of failure. All shared state is read from AppSettings.
Imports System.Data.SqlClient
Imports System.Windows

Public Class DataAccess

    ''' <summary>
    ''' Returns pstrDateiname with its drive letter replaced by the server's when VelvelorPathServer
    ''' is a local drive path; otherwise the name comes back unchanged, and Nothing comes back as an
    ''' empty string. On an exception it shows a message and still returns the value held so far.
    ''' </summary>
    Private Shared Function ChangeDriveForJETDB(ByVal pstrDateiname As String) As String
        Dim strComputername As String = If(pstrDateiname, "")

        Try
            Dim strVelvelorServer As String

            ' A UNC server path (leading backslash) or one without a drive letter fails the test
            ' below, so paths on network shares stay as stored in the database.
            strVelvelorServer = AppSettings.VelvelorPathServer

            ' Laufwerk ersetzen, wenn lokal suchen 
            If Left(strVelvelorServer, 1) <> "\" AndAlso
                Mid(strVelvelorServer, 2, 2) = ":\" AndAlso
                    Mid(pstrDateiname, 2, 2) = ":\" Then
                ' Example: server "D:\Velvelor\" and file "C:\Daten\CDProjek.1" give
                ' "D:\Daten\CDProjek.1".
                strComputername = Left(strVelvelorServer, 1) & Mid(pstrDateiname, 2)
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Appsettings.ChangeDriveForJETDB", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return strComputername
    End Function

    '--------------------------------------------------------------------------------
    ' Procedure    : DBInsert
    ' Purpose      : Daten einfügen
    '--------------------------------------------------------------------------------
    Public Shared Sub DBInsert(ByVal pstrSQL As String)
        Try
            Const gboUseSQL As Boolean = True

            If gboUseSQL = False AndAlso AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
            ElseIf gboUseSQL = True AndAlso AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                ' With the SQL setting, each call opens a new connection and runs pstrSQL as a
                ' non-query; pstrSQL is sent exactly as given, so any values must already be
                ' written into it.
                Dim mySQLConnection As SqlClient.SqlConnection
                Dim mySQLCommand As SqlClient.SqlCommand
                Dim intNumberOfRecordsAffected As Integer

                mySQLConnection = New SqlConnection(GetDatabaseConnectionString())
                Try
                    mySQLConnection.Open()
                    mySQLCommand = New SqlCommand(pstrSQL, mySQLConnection)
                    intNumberOfRecordsAffected = mySQLCommand.ExecuteNonQuery()
                Finally
                    ' Closing in Finally releases the connection even when ExecuteNonQuery throws;
                    ' the exception then reaches the outer Catch and is only shown, so callers
                    ' cannot tell whether the insert happened.
                    mySQLConnection.Close()
                End Try
                mySQLConnection = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.DBInsert()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    ' Procedure    : DBUpdate
    ' Purpose      : Daten updaten
    '--------------------------------------------------------------------------------
    Public Shared Sub DBUpdate(ByRef pdsDataset As DataSet, pstrSQL As String)
        Try
            Const gboUseSQL As Boolean = True

            If gboUseSQL = False AndAlso AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
            ElseIf gboUseSQL = True AndAlso AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                Dim mySQLConnection As SqlClient.SqlConnection
                Dim mySQLDataadapter As SqlClient.SqlDataAdapter
                Dim cmd As SqlClient.SqlCommandBuilder

                ' pstrSQL, the adapter's select text, defines the table the builder writes back
                ' to; it must select the table's key columns, or the builder cannot generate
                ' UPDATE and DELETE commands.
                mySQLConnection = New SqlConnection(GetDatabaseConnectionString())
                mySQLDataadapter = New SqlDataAdapter(pstrSQL, mySQLConnection)
                ' Creating the builder attaches it to the adapter, which then takes its INSERT,
                ' UPDATE and DELETE commands from it; cmd is not read again, but without this line
                ' Update fails on any changed row.
                cmd = New SqlCommandBuilder(mySQLDataadapter)
                ' Update(DataSet) writes back the table named "Table", the default name Fill
                ' gives, so pdsDataset should come from a Fill such as the GetDataText methods.
                ' The adapter opens and closes the connection itself and accepts the changes of
                ' each saved row.
                mySQLDataadapter.Update(pdsDataset)
                mySQLDataadapter.Dispose()
                mySQLConnection.Close()
                mySQLConnection = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.DBUpdate()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    '--------------------------------------------------------------------------------
    ' Procedure    : GetDatabaseConnectionString
    ' Purpose      : Connection String zur Verfügung stellen
    '--------------------------------------------------------------------------------
    Public Shared Function GetDatabaseConnectionString(Optional ByVal pstrDatabaseName As String = Nothing) As String
        ' strConnection is set only after a branch completes, so an exception, or a DatabaseTyp
        ' that is neither JET nor SQL, returns an empty string.
        Dim strConnection As String = ""
        Dim strVerbindung As String = String.Empty
        Dim strPath As String = String.Empty

        Try
            ' DatabaseTyp alone picks the format: an OLE DB Jet string for a file database, or a
            ' SQL Server string in which single quotes in user and password are doubled so they
            ' stay inside their quoted values.
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                ' For Jet, pstrDatabaseName picks the file: for example "CDFIRMEN" looks up column
                ' FIRMEN in the company's FIRMA row, while "CDBESTELL" is built from the server
                ' path.
                strPath = GetJETDBPath(pstrDatabaseName)
                strVerbindung = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath
            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                ' On SQL Server pstrDatabaseName is ignored and all data sits in one database per
                ' company; for example, FirmenNr 3 gives "Velvelor3". SQL authentication is used,
                ' not Windows login.
                strVerbindung = "Server='" & AppSettings.SQLServerName & "';User='" &
                    Replace(AppSettings.SQLUser, "'", "''") & "';Password='" & Replace(AppSettings.SQLPassword, "'", "''") & "';Database='" & "Velvelor" & AppSettings.FirmenNr &
                    "';Integrated Security='" & "False" & "';Connect Timeout=30"
            End If
            strConnection = strVerbindung

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.GetDatabaseConnectionString()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return strConnection
    End Function

    '--------------------------------------------------------------------------------
    ' Procedure    : GetDataTextbausteine
    ' Purpose      : Textbausteine laden
    '--------------------------------------------------------------------------------
    Public Shared Function GetDataTextbausteine(pstrSQL As String) As DataSet
        ' dsDataset stays Nothing if anything throws, so callers must check for Nothing; a
        ' DatabaseTyp that matches neither branch returns an empty DataSet instead.
        Dim dsDataset As DataSet = Nothing

        Try
            Dim returnDs As New DataSet
            Dim gboUseSQL As Boolean = True

            ' gboUseSQL is True here, so each condition reduces to the type test itself and the
            ' branch matching DatabaseTyp runs.
            If gboUseSQL = (AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET) Then
                Dim myOLEConnection As OleDb.OleDbConnection
                Dim myCommand As OleDb.OleDbCommand
                Dim myAdapter As OleDb.OleDbDataAdapter

                ' On Jet, text blocks are read from the CDFIRMEN database, whose file path
                ' GetJETDBPath takes from column FIRMEN of the FIRMA row for FirmenNr.
                myOLEConnection = New OleDb.OleDbConnection(GetDatabaseConnectionString("CDFIRMEN"))
                myCommand = New OleDb.OleDbCommand(pstrSQL, myOLEConnection)
                myAdapter = New OleDb.OleDbDataAdapter()
                Try
                    myOLEConnection.Open()
                    myAdapter.SelectCommand = myCommand
                    ' Fill puts the result in a table named "Table"; the Finally closes the
                    ' connection whether or not Fill succeeds.
                    myAdapter.Fill(returnDs)
                Finally
                    myOLEConnection.Close()
                End Try
            ElseIf gboUseSQL = (AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL) Then
                Dim mySQLConnection As SqlClient.SqlConnection
                Dim mySQLCommand As SqlClient.SqlCommand
                Dim mySQLDataAdapter As SqlClient.SqlDataAdapter

                ' No database name is passed on SQL Server, so the text blocks are read from the
                ' company database, Velvelor followed by FirmenNr.
                mySQLConnection = New SqlConnection(GetDatabaseConnectionString())
                mySQLCommand = New SqlCommand(pstrSQL, mySQLConnection)
                mySQLDataAdapter = New SqlDataAdapter()
                Try
                    mySQLConnection.Open()
                    mySQLDataAdapter.SelectCommand = mySQLCommand
                    mySQLDataAdapter.Fill(returnDs)
                Finally
                    mySQLConnection.Close()
                End Try
            End If

            dsDataset = returnDs

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.GetDataTextbausteine()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return dsDataset
    End Function

    '--------------------------------------------------------------------------------
    ' Procedure    : GetDataTextProjekt
    ' Purpose      :Texte aus Projektanfrage, Bestellung oder Reparaturauftrag laden
    '--------------------------------------------------------------------------------
    Public Shared Function GetDataTextProjekt(pstrSQL As String) As DataSet
        ' Returns Nothing on any error and an empty DataSet when DatabaseTyp matches neither
        ' branch, as GetDataTextbausteine does; here the Jet database depends on
        ' AppSettings.Quelle.
        Dim dsDataset As DataSet = Nothing

        Try
            Dim returnDs As New DataSet
            Dim gboUseSQL As Boolean = True

            If gboUseSQL = (AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET) Then
                Dim strDatabase As String = String.Empty

                ' Maps the source to a Jet database; for example "REPARATUR" gives CDREPARA, whose
                ' path comes from column REPARA of FIRMA. Any other Quelle leaves strDatabase
                ' empty, and GetJETDBPath then fails on Substring(2) inside its own Try and
                ' returns an empty path.
                Select Case AppSettings.Quelle
                    Case "PROJEKT", "PROJEKTNACHTRAG"
                        strDatabase = "CDPROJEK"
                    Case "REPARATUR"
                        strDatabase = "CDREPARA"
                    Case "BESTELLUNG"
                        strDatabase = "CDBESTELL"
                End Select

                Dim myOLEConnection As OleDb.OleDbConnection
                Dim myCommand As OleDb.OleDbCommand
                Dim myAdapter As OleDb.OleDbDataAdapter

                myOLEConnection = New OleDb.OleDbConnection(GetDatabaseConnectionString(strDatabase))
                myCommand = New OleDb.OleDbCommand(pstrSQL, myOLEConnection)
                myAdapter = New OleDb.OleDbDataAdapter()
                Try
                    myOLEConnection.Open()
                    myAdapter.SelectCommand = myCommand
                    myAdapter.Fill(returnDs)
                Finally
                    myOLEConnection.Close()
                End Try
                myOLEConnection = Nothing
            ElseIf gboUseSQL = (AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL) Then
                Dim mySQLConnection As SqlClient.SqlConnection
                Dim mySQLCommand As SqlClient.SqlCommand
                Dim mySQLDataAdapter As SqlClient.SqlDataAdapter

                ' SQL Server holds every source in one company database, so Quelle is not
                ' consulted in this branch.
                mySQLConnection = New SqlConnection(GetDatabaseConnectionString())
                mySQLCommand = New SqlCommand(pstrSQL, mySQLConnection)
                mySQLDataAdapter = New SqlDataAdapter()
                Try
                    mySQLConnection.Open()
                    mySQLDataAdapter.SelectCommand = mySQLCommand
                    mySQLDataAdapter.Fill(returnDs)
                Finally
                    mySQLConnection.Close()
                End Try
                mySQLConnection = Nothing
            End If

            dsDataset = returnDs

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.GetDataTextProjekt()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return dsDataset
    End Function

    '--------------------------------------------------------------------------------
    ' Procedure    : GetDataTextStamm
    ' Purpose      : Dateneinträge der Absender etc suchen
    '--------------------------------------------------------------------------------
    Public Shared Function GetDataTextStamm(pstrSQL As String) As DataSet
        ' Reads master entries with the same Quelle-to-database mapping and error handling as
        ' GetDataTextProjekt; only the SQL text passed in differs.
        Dim dsDataset As DataSet = Nothing

        Try
            Dim returnDs As New DataSet
            Dim gboUseSQL As Boolean = True

            If gboUseSQL = (AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET) Then
                Dim strDatabase As String = String.Empty

                ' BESTELLUNG maps to CDBESTELL, the one name GetJETDBPath builds without querying
                ' FIRMA.
                Select Case AppSettings.Quelle
                    Case "PROJEKT", "PROJEKTNACHTRAG"
                        strDatabase = "CDPROJEK"
                    Case "REPARATUR"
                        strDatabase = "CDREPARA"
                    Case "BESTELLUNG"
                        strDatabase = "CDBESTELL"
                End Select

                Dim myOLEConnection As OleDb.OleDbConnection
                Dim myCommand As OleDb.OleDbCommand
                Dim myAdapter As OleDb.OleDbDataAdapter

                myOLEConnection = New OleDb.OleDbConnection(GetDatabaseConnectionString(strDatabase))
                myCommand = New OleDb.OleDbCommand(pstrSQL, myOLEConnection)
                myAdapter = New OleDb.OleDbDataAdapter()
                Try
                    myOLEConnection.Open()
                    myAdapter.SelectCommand = myCommand
                    myAdapter.Fill(returnDs)
                Finally
                    myOLEConnection.Close()
                End Try
            ElseIf gboUseSQL = (AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL) Then
                Dim mySQLConnection As SqlClient.SqlConnection
                Dim mySQLCommand As SqlClient.SqlCommand
                Dim mySQLDataAdapter As SqlClient.SqlDataAdapter

                mySQLConnection = New SqlConnection(GetDatabaseConnectionString())
                mySQLCommand = New SqlCommand(pstrSQL, mySQLConnection)
                mySQLDataAdapter = New SqlDataAdapter()
                Try
                    mySQLConnection.Open()
                    mySQLDataAdapter.SelectCommand = mySQLCommand
                    mySQLDataAdapter.Fill(returnDs)
                Finally
                    mySQLConnection.Close()
                End Try
            End If

            dsDataset = returnDs

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.GetDataTextStamm()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return dsDataset
    End Function

    '--------------------------------------------------------------------------------
    ' Procedure    : GetJETDBPath
    ' Purpose      : Datenbankpfad ermitteln
    '--------------------------------------------------------------------------------
    Public Shared Function GetJETDBPath(pstrDatabaseName As String) As String
        ' Returns an empty string unless DatabaseTyp is JET, and also when the lookup throws or
        ' FIRMA has no row for FirmenNr.
        Dim strDateiname As String = ""
        Dim strVerbindung As String = String.Empty
        Dim strSQL As String = String.Empty
        Dim oleDS As New DataSet

        Try
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                ' CDBestell has no column in FIRMA, so its path is built directly; for example,
                ' server "D:\Velvelor\" and FirmenNr 3 give "D:\Velvelor\Daten\CDBestell.3".
                ' VelvelorPathServer must end with a backslash.
                If pstrDatabaseName.ToUpper = "CDBESTELL" Then
                    strDateiname = AppSettings.VelvelorPathServer & "Daten\" & "CDBestell." & AppSettings.FirmenNr
                Else
                    ' The column name is the database name without its first two characters; for
                    ' example "CDPROJEK" with FirmenNr 3 gives SELECT PROJEK FROM FIRMA WHERE
                    ' Recordnr=3. A name shorter than two characters makes Substring throw, and
                    ' the Catch turns that into a message and an empty result.
                    strSQL = "SELECT " & pstrDatabaseName.Substring(2) & " FROM FIRMA WHERE Recordnr=" & AppSettings.FirmenNr

                    ' FIRMA is read from Velvelor.mdb in the server's Daten folder, whatever
                    ' database is requested.
                    strVerbindung = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AppSettings.VelvelorPathServer & "Daten\Velvelor.mdb"

                    Dim oleConn As OleDb.OleDbConnection
                    Dim oleComm As OleDb.OleDbCommand
                    Dim oleAdap As OleDb.OleDbDataAdapter

                    oleConn = New OleDb.OleDbConnection(strVerbindung)
                    oleComm = New OleDb.OleDbCommand(strSQL, oleConn)
                    oleAdap = New OleDb.OleDbDataAdapter

                    Try
                        oleConn.Open()
                        oleAdap.SelectCommand = oleComm
                        oleAdap.Fill(oleDS)
                    Finally
                        oleConn.Close()
                    End Try
                    oleConn = Nothing

                    Dim strPfad As String = String.Empty
                    ' Each row overwrites strPfad, so with several matching rows the last one
                    ' wins, and with none the result stays empty. A NULL path becomes an empty
                    ' string through ToString and passes ChangeDriveForJETDB unchanged.
                    For Each row As DataRow In oleDS.Tables(0).Rows
                        strPfad = row(pstrDatabaseName.Substring(2)).ToString

                        ' evt. Laufwerk ersetzen, wenn lokal
                        strPfad = ChangeDriveForJETDB(strPfad)
                    Next

                    strDateiname = strPfad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.GetJETDBPath()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return strDateiname
    End Function

    '--------------------------------------------------------------------------------
    ' Procedure    : GetDataRTFNotizenBildDoku / SetDataRTFNotizenBildDoku
    ' Purpose      : Bildnotizen (RTF) des Projekts / der Reparatur aus Plan_RTF laden bzw. speichern (WinRTFLight)
    '--------------------------------------------------------------------------------
    Public Shared Function GetDataRTFNotizenBildDoku() As String
        ' No row gives an empty string.
        Dim strNotizenBildDoku As String = String.Empty

        Try
            ' Uses AppSettings.ConnectionString rather than GetDatabaseConnectionString, so it
            ' targets SQL Server whatever DatabaseTyp is set; the row is chosen by PrjRepNr and
            ' Reparatur.
            Using mySQLConnection As New SqlConnection(AppSettings.ConnectionString)
                Dim mySQLCommand As New SqlCommand("SELECT NotizenBildDoku FROM Plan_RTF WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur", mySQLConnection)
                mySQLCommand.Parameters.AddWithValue("@PrjNr", AppSettings.PrjRepNr)
                mySQLCommand.Parameters.AddWithValue("@Reparatur", AppSettings.Reparatur)
                mySQLConnection.Open()
                ' ExecuteScalar returns Nothing when there is no row and DBNull when the column is
                ' NULL; TryCast turns both, and any non-string value, into Nothing, which If
                ' replaces with an empty string.
                strNotizenBildDoku = If(TryCast(mySQLCommand.ExecuteScalar(), String), String.Empty)
            End Using

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataAccess.GetDataRTFNotizenBildDoku()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return strNotizenBildDoku
    End Function

    ''' <summary>
    ''' There is no Try here, unlike the other methods, so connection and SQL errors reach the
    ''' caller; the Using block still closes the connection.
    ''' </summary>
    Public Shared Sub SetDataRTFNotizenBildDoku(pstrRTF As String)
        ' Updates the row of the project / repair, or adds it.
        Using mySQLConnection As New SqlConnection(AppSettings.ConnectionString)
            Dim mySQLCommand As New SqlCommand("UPDATE Plan_RTF SET NotizenBildDoku = @NotizenBildDoku WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur", mySQLConnection)
            mySQLCommand.Parameters.AddWithValue("@NotizenBildDoku", pstrRTF)
            mySQLCommand.Parameters.AddWithValue("@PrjNr", AppSettings.PrjRepNr)
            mySQLCommand.Parameters.AddWithValue("@Reparatur", AppSettings.Reparatur)
            mySQLConnection.Open()
            ' ExecuteNonQuery returns the number of affected rows; zero means no row exists for
            ' this project or repair, so the same command is reused with INSERT text and keeps its
            ' three parameters.
            If mySQLCommand.ExecuteNonQuery() = 0 Then
                mySQLCommand.CommandText = "INSERT INTO Plan_RTF (PrjNr, Reparatur, NotizenBildDoku) VALUES (@PrjNr, @Reparatur, @NotizenBildDoku)"
                mySQLCommand.ExecuteNonQuery()
            End If
        End Using
    End Sub
End Class
