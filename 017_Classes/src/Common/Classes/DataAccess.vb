Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Permissions

Namespace Common.Classes
''' <summary>
''' Connection and path state for one company, with FirmenNr picking the company. Jet connections
''' are cached per database name and kept open. SQL Server connections are created per call and
''' closed when the call ends.
''' </summary>
Public Class DataAccess

    Public Const EMPTY_DATE As Date = #1/1/1900#

    ''' <summary>
    ''' Only DBNull is mapped to a default. Any other value goes through the VB conversion and
    ''' throws if it cannot convert. Inside the body the unbracketed CBool is the VB keyword, not a
    ''' recursive call.
    ''' </summary>
    Public Overloads Shared Function [CBool](ByVal pDBField As Object) As Boolean
        Return Not IsDBNull(pDBField) AndAlso CBool(pDBField)
    End Function

    Public Overloads Shared Function [CDate](ByVal pDBField As Object) As Date
        ' DBNull maps to EMPTY_DATE.
        Return If(IsDBNull(pDBField), EMPTY_DATE, CDate(pDBField))
    End Function

    Public Overloads Shared Function [CDbl](ByVal pDBField As Object) As Double
        Return If(IsDBNull(pDBField), 0.0, CDbl(pDBField))
    End Function

    Public Overloads Shared Function [CInt](ByVal pDBField As Object) As Integer
        Return If(IsDBNull(pDBField), 0, CInt(pDBField))
    End Function

    Public Overloads Shared Function [CLng](ByVal pDBField As Object) As Long
        Return If(IsDBNull(pDBField), 0, CLng(pDBField))
    End Function

    Public Overloads Shared Function [CStr](ByVal pDBField As Object) As String
        ' DBNull maps to "".
        Return If(IsDBNull(pDBField), "", CStr(pDBField))
    End Function

    Private Function ChangeDriveForJETDB(ByVal pstrDateiname As String) As String
        ChangeDriveForJETDB = If(pstrDateiname, "")
        ' The drive is swapped only when both DatabasePath and the stored file start with a drive
        ' letter, as in "X:\". With DatabasePath "D:\Data" and "C:\Firma\a.mdb" the result is
        ' "D:\Firma\a.mdb". UNC paths and empty input come back unchanged, with Nothing returned
        ' as "".
        If Left(Me.DatabasePath, 1) <> "\" AndAlso Mid(Me.DatabasePath, 2, 2) = ":\" AndAlso Mid(pstrDateiname, 2, 2) = ":\" Then
            ChangeDriveForJETDB = Left(Me.DatabasePath, 1) & Mid(pstrDateiname, 2)
        End If
    End Function

    Public Function CheckDBConnection(ByVal pstrDBName As String) As Boolean
        Dim blnOk As Boolean = False

        ' Every exception is swallowed, so the result only means "could open" or "could not open".
        ' For Jet, building the connection string also resolves the path and caches it.
        Try
            'Datenbankkonnektion zusammenbauen
            Dim strDB_Con As String = Me.GetDBConString(pstrDBName)

            'Verbindung erstellen und pr?fen
            Dim dbCon As DbConnection = Nothing
            ' With an Undefined DBType dbCon stays Nothing, and Open throws into the Catch, so the
            ' result is False.
            If DBType = DBTyp.JET Then
                dbCon = New OleDb.OleDbConnection(strDB_Con)
            ElseIf DBType = DBTyp.SQL Then
                dbCon = New SqlClient.SqlConnection(strDB_Con)
            End If
            Using dbCon
                dbCon.Open()
                If dbCon.State = ConnectionState.Open Then
                    blnOk = True
                End If
            End Using
        Catch ex As Exception
            'Hier keinen Fehler, d.h. gleich gar nichts anzeigen, da es um die Frage geht, ob ein Server irgendwo k?nnektiert.
        End Try
        Return blnOk
    End Function

    'Datenbanktyp (SQL oder Access)
    Public Enum DBTyp
        ''' <summary>
        ''' Undefined is the default value of a new field. Clear sets it, and then every query
        ''' branch is skipped.
        ''' </summary>
        Undefined = 0
        SQL = 1
        JET = 2
    End Enum

    Public Sub Clear()
        _Server = ""
        _User = ""
        _Password = ""
        _DatabasePath = ""
        _DBType = DBTyp.Undefined
        Me.FirmenNr = 0
        ' The dictionaries are created here because the constructor calls Clear before any other
        ' code. They must exist before DisposeAllJETDBConnections walks them.
        If IsNothing(_JETDBConDict) Then
            _JETDBConDict = New Dictionary(Of String, OleDbConnection)(StringComparer.InvariantCultureIgnoreCase)
        End If
        Me.DisposeAllJETDBConnections()

        If IsNothing(_JETDBPathsDict) Then
            _JETDBPathsDict = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        End If
        _JETDBPathsDict.Clear()
    End Sub

    Public Sub Copy(ByVal sourceObj As DataAccess)
        _Server = sourceObj._Server
        _User = sourceObj._User
        _Password = sourceObj._Password
        _DatabasePath = sourceObj._DatabasePath
        _DBType = sourceObj._DBType
        _FirmenNr = sourceObj._FirmenNr
        ' Connection objects are shared by reference and not reopened. Disposing them through
        ' either instance affects both.
        _JETDBConDict.Clear()
        For Each kv In sourceObj._JETDBConDict
            _JETDBConDict(kv.Key) = kv.Value
        Next
        _JETDBPathsDict.Clear()
        For Each kv In sourceObj._JETDBPathsDict
            _JETDBPathsDict(kv.Key) = kv.Value
        Next
    End Sub

    Public Function DBNonQuery(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object)) As Boolean
        Dim blnOk As Boolean = False
        Me.RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = DBTyp.JET Then
            Dim oleConn As OleDbConnection = Me.GetDBCon(pstrDBName)
            If oleConn.State <> ConnectionState.Open Then
                oleConn.Open()
            End If
            Dim oleCmd As OleDbCommand = New OleDbCommand(pstrSQL, oleConn)
            If Not IsNothing(pdicParams) Then
                For Each kv In pdicParams
                    ' OLE DB binds parameters by position, so the dictionary must enumerate in the
                    ' same order as the placeholders in the SQL. Keys are given without "@", which
                    ' is added here.
                    oleCmd.Parameters.AddWithValue("@" & kv.Key, kv.Value)
                Next
            End If
            oleCmd.ExecuteNonQuery()
        ElseIf DBType = DBTyp.SQL Then
            Dim sqlConn As SqlConnection = Me.GetDBCon(pstrDBName)
            Using sqlConn
                sqlConn.Open()
                Dim sqlCmd As SqlCommand = New SqlCommand(pstrSQL, sqlConn)
                If Not IsNothing(pdicParams) Then
                    For Each kv In pdicParams
                        sqlCmd.Parameters.AddWithValue("@" & kv.Key, kv.Value)
                    Next
                End If
                sqlCmd.ExecuteNonQuery()
            End Using
        End If
        ' Returns True whenever no exception was thrown, including when DBType is Undefined and
        ' nothing ran. Errors propagate to the caller.
        blnOk = True
        Return blnOk
    End Function

    Public Function DBScalar(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object)) As Object
        ' Stays DBNull when DBType is neither JET nor SQL.
        Dim objValue As Object = DBNull.Value
        Dim objResult As Object = DBNull.Value

        Me.RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = DBTyp.JET Then
            Dim oleConn As OleDbConnection = Me.GetDBCon(pstrDBName)
            If oleConn.State <> ConnectionState.Open Then
                oleConn.Open()
            End If
            Dim oleCmd As OleDbCommand = New OleDbCommand(pstrSQL, oleConn)
            If Not IsNothing(pdicParams) Then
                For Each kv In pdicParams
                    oleCmd.Parameters.AddWithValue("@" & kv.Key, kv.Value)
                Next
            End If
            ' ExecuteScalar returns Nothing when no row comes back and DBNull when the first cell
            ' is null.
            objResult = oleCmd.ExecuteScalar()
        ElseIf DBType = DBTyp.SQL Then
            Dim sqlConn As SqlConnection = Me.GetDBCon(pstrDBName)
            Using sqlConn
                sqlConn.Open()
                Dim sqlCmd As SqlCommand = New SqlCommand(pstrSQL, sqlConn)
                If Not IsNothing(pdicParams) Then
                    For Each kv In pdicParams
                        sqlCmd.Parameters.AddWithValue("@" & kv.Key, kv.Value)
                    Next
                End If
                objResult = sqlCmd.ExecuteScalar()
            End Using
        End If
        objValue = objResult
        Return objValue
    End Function


    Public Function DBSelect(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object)) As DataSet
        Dim result As DataSet = New DataSet()
        Dim dset As DataSet = New DataSet()

        Me.RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = DBTyp.JET Then
            Dim oleConn As OleDbConnection = Me.GetDBCon(pstrDBName)
            If oleConn.State <> ConnectionState.Open Then
                oleConn.Open()
            End If
            Dim oleCmd As OleDbCommand = New OleDbCommand(pstrSQL, oleConn)
            Dim adp As OleDbDataAdapter = New OleDbDataAdapter()
            adp.SelectCommand = oleCmd
            If Not IsNothing(pdicParams) Then
                For Each kv In pdicParams
                    oleCmd.Parameters.AddWithValue("@" + kv.Key, kv.Value)
                Next
            End If
            ' With an Undefined DBType the DataSet is returned empty.
            adp.Fill(dset)
        ElseIf DBType = DBTyp.SQL Then
            Dim sqlConn As SqlConnection = Me.GetDBCon(pstrDBName)
            Using sqlConn
                sqlConn.Open()
                Dim sqlCmd As SqlCommand = New SqlCommand(pstrSQL, sqlConn)
                Dim sqladp As SqlDataAdapter = New SqlDataAdapter()
                sqladp.SelectCommand = sqlCmd
                If Not IsNothing(pdicParams) Then
                    For Each kv In pdicParams
                        sqlCmd.Parameters.AddWithValue("@" + kv.Key, kv.Value)
                    Next
                End If
                sqladp.Fill(dset)
            End Using
        End If
        result = dset
        Return result
    End Function

    Public Sub DisposeAllJETDBConnections()
        SyncLock Me
            ' A snapshot is iterated so the dictionary can be cleared afterwards.
            For Each kvp In _JETDBConDict.ToList()
                Dim conn As OleDbConnection = kvp.Value
                If Not IsNothing(conn) Then
                    conn.Dispose()
                End If
            Next
            _JETDBConDict.Clear()
        End SyncLock
    End Sub

    Private Sub DisposeJETDBConnection(ByVal pstrDBName As String)
        SyncLock Me
            Dim conn As OleDbConnection = Nothing
            If _JETDBConDict.TryGetValue(pstrDBName, conn) Then
                If Not IsNothing(conn) Then
                    conn.Dispose()
                End If
                _JETDBConDict.Remove(pstrDBName)
            End If
        End SyncLock
    End Sub

    Public Property FirmenNr() As Integer
        Get
            Return Me._FirmenNr
        End Get
        Set(ByVal value As Integer)
            Me._FirmenNr = value
        End Set
    End Property

    Private Function GetDBCon(ByVal pstrDBName As String) As DbConnection
        Dim dbCon As DbConnection = Nothing
        If Me.DBType = DBTyp.JET Then
            Dim oleConn As OleDbConnection = Nothing
            ' Jet connections are reused per name, ignoring case, and stay open after queries
            ' until they are disposed. SQL connections are always new, and callers dispose them in
            ' Using.
            If Not _JETDBConDict.TryGetValue(pstrDBName, oleConn) Then
                oleConn = New OleDb.OleDbConnection(GetDBConString(pstrDBName))
                _JETDBConDict(pstrDBName) = oleConn
            End If
            dbCon = oleConn
        ElseIf Me.DBType = DBTyp.SQL Then
            dbCon = New SqlClient.SqlConnection(GetDBConString(pstrDBName))
        End If
        Return dbCon
    End Function

    Private Function GetDBConString(ByVal pstrDBName As String) As String
        Dim strDB_Con As String = ""
        If Me.DBType = DBTyp.JET Then
            Dim strJETDBPath As String = Me.GetJETDBPath(pstrDBName)
            strDB_Con = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + strJETDBPath
        ElseIf Me.DBType = DBTyp.SQL Then
            ' For SQL the database is "Velvelor", or "Velvelor" plus FirmenNr in three digits, e.g.
            ' FirmenNr 7 gives Velvelor007. The closing quote is added after the number.
            strDB_Con = "Server='" & _
                  Me.Server & _
                  "';User='" & _
                  Me.User.Replace("'", "''") & _
                  "';Password='" & _
                  Me.Password.Replace("'", "''") & _
                  "';Database='Velvelor"
            If Not String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) Then
                strDB_Con = strDB_Con & Me.FirmenNr.ToString("000")
            End If
            strDB_Con = strDB_Con & _
                "';Integrated Security='False';Connect Timeout=30"
        End If
        Return strDB_Con
    End Function

    ''' <summary>
    ''' Die Methode liefert den vollen (quadifizierten) Tabellennamen zur?ck
    ''' </summary>
    ''' <param name="pstrDBName"></param>
    ''' <param name="pstrTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFullTableName(ByVal pstrDBName As String, ByVal pstrTableName As String) As String
        Dim strResult As String = ""
        Dim strDBQualifier As String = ""
        If Me.DBType = DBTyp.JET Then
            strDBQualifier = "[" + GetJETDBPath(pstrDBName) + "]."
        Else
            ' The SQL qualifier appends FirmenNr except for the velvelor database, e.g. "Velvelor007.dbo.".
            strDBQualifier = "Velvelor" + If(String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase), "", FirmenNr.ToString("000")) + ".dbo."

        End If
        strResult = strDBQualifier + GetTableName(pstrDBName, pstrTableName)
        Return strResult
    End Function

    ''' <summary>
    ''' Die Methode liefert die JETDB-Datei mit Laufwerk und Ordner zur?ck
    ''' Sie verf?gt ?ber einen Cache - ?hnlich wie GlobaleMethoden.GetTableName 
    ''' => aber nur f?r JET.
    ''' </summary>
    ''' <param name="pstrDBName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 5.1.15 Es wird als Cache ein Dictionary verwendet, das wie bei GlobaleMethoden.GetDBConString
    ''' verwaltet wird.
    ''' 5.1.16 _JETDBPathsDict wird gel?scht, wenn es nicht mehr g?ltig ist
    ''' 17.1.16 Es wird auch f?r JET-DBs die (eventuell) entfernle DB gesucht => siehe GlobaleMethoden.GetDBConString
    ''' </remarks>
    Private Function GetJETDBPath(ByVal pstrDBName As String) As String

        Dim result As String = ""
        If Me.DBType <> DataAccess.DBTyp.JET Then
            'Nothing to do
        Else
            Dim strJETDBPath As String = ""
            ' Paths are cached by name, ignoring case. The cache is not keyed by FirmenNr, so a
            ' changed FirmenNr only takes effect after Clear.
            If _JETDBPathsDict.TryGetValue(pstrDBName, strJETDBPath) Then
                result = strJETDBPath
            Else
                'Datenbanknamen - alle bis auf die Firmen.mdb - k?nnen bei der Belieferungslieferung je nach Doppelbelieferung auch auf einem FTP-Server liegen
                Dim strZielDriveAndPath As String
                ' These names are looked up in the FIRMA table of Velvelor.mdb, in the column of
                ' the same name on the row whose Recordnr is FirmenNr. A DBNull cell yields "",
                ' which is cached as the path.
                Dim arrStaticDBNames() As String = {"Firmen", "SAdres", "SArchi", "SInter", "SKunde", "SLiefe", "SArtik", "SLeist", "Projek", "Repara", "Nachka", "Statis", "Lagerd", "Mitarb"}
                If arrStaticDBNames.Contains(pstrDBName, StringComparer.InvariantCultureIgnoreCase) Then
                    'Lesen des Fhrwerts ?ber die Datenbank "velvelor.Firmen"
                    Dim strSQL_Firma As String = "SELECT " & pstrDBName & _
                                                 " FROM FIRMA WHERE Recordnr=" & Me.FirmenNr.ToString("000")

                    ' A separate connection is used here and not the cached one. Velvelor.mdb can
                    ' sit on a different drive than the company files.
                    Dim strDB_Con As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(Me.DatabasePath, "Velvelor.mdb")
                    Dim fuehrwerk As String = ""
                    Using oleConn As OleDbConnection = New OleDbConnection(strDB_Con)

                        Dim oleCmd As OleDbCommand = New OleDbCommand(strSQL_Firma, oleConn)
                        oleConn.Open()
                        fuehrwerk = [CStr](oleCmd.ExecuteScalar)
                        oleConn.Close()
                    End Using

                    'Pfad zusammensetzen
                    strZielDriveAndPath = ChangeDriveForJETDB(fuehrwerk)
                ElseIf String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) Then
                    strZielDriveAndPath = Path.Combine(Me.DatabasePath, "Velvelor.mdb")
                Else
                    ' Other names map to a file in DatabasePath, e.g. FirmenNr 7 gives
                    ' "CD<name>.007".
                    strZielDriveAndPath = Path.Combine(Me.DatabasePath, "CD" + pstrDBName + "." + Me.FirmenNr.ToString("000"))
                End If

                'Hinzuf?gen
                Me.InsertJETDBPath(pstrDBName, strZielDriveAndPath)

                strJETDBPath = strZielDriveAndPath
                result = strJETDBPath
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Liefere den Tabellennamen, so wie er in der DB ist.
    ''' </summary>
    ''' <param name="pstrDBName"></param>
    ''' <param name="pstrTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableName(ByVal pstrDBName As String, ByVal pstrTableName As String) As String
        ' On SQL Server every logical database shares one catalog, so table names carry the
        ' database name as a prefix. For example ("SKunde", "Adr") gives "SKunde_Adr".
        Return If(Me.DBType = DBTyp.SQL, pstrDBName & "_" & pstrTableName, pstrTableName)
    End Function

    ''' <summary>
    ''' Die Methode f?gt den JETDB-Pfad der ?bergebenen Datenbank dem Dictionary _JETDBPathsDict hinzu.
    ''' Hat sich ein bereits vorhandener Pfad ge?ndert, wird die zugeh?rige Datenbankverbindung disposed.
    ''' </summary>
    ''' <param name="pstrDBName"></param>
    ''' <param name="pstrJETDBPath"></param>
    ''' <remarks>
    ''' 5.1.15
    ''' </remarks>
    Public Sub InsertJETDBPath(ByVal pstrDBName As String, ByVal pstrJETDBPath As String)
        'Pr?fen, ob JETDB-Pfad bereits vorhanden ist und wenn ja, ob er sich ge?ndert hat. Wenn ja war die DB-Connection eventuell die nicht die richtige.
        'Daher muss die DBCon disposed werden.
        Dim strJETDBPath As String = ""
        ' A changed path disposes the cached connection, so the next GetDBCon builds one for the
        ' new file.
        If _JETDBPathsDict.TryGetValue(pstrDBName, strJETDBPath) Then
            'Wenn sich der Pfad ge?ndert hat -> Verbindung disposen
            If Not String.Equals(strJETDBPath, pstrJETDBPath, StringComparison.InvariantCultureIgnoreCase) Then
                'Da sich der Pfad ge?ndert hat, ist die DBCOn nicht geeignet -> disposen
                Me.DisposeJETDBConnection(pstrDBName)
            End If
        End If
        'Es dauert zwar ewig, kontinuierlich die Existenz zu pr?fen -> daher wird immer der Pfad hinzugef?gt.
        _JETDBPathsDict(pstrDBName) = pstrJETDBPath
    End Sub


    Public Property DatabasePath() As String
        Get
            Return Me._DatabasePath
        End Get
        Set(ByVal value As String)
            Me._DatabasePath = value
        End Set
    End Property

    Public Property DBType() As DataAccess.DBTyp
        Get
            Return Me._DBType
        End Get
        Set(ByVal value As DataAccess.DBTyp)
            Me._DBType = value
        End Set
    End Property

    ''' <summary>
    ''' Retourniert alle Tabellennamen der Datank
    ''' </summary>
    ''' <param name="pstrDBName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableNamesOfDB(ByVal pstrDBName As String) As String()
        Dim result As String() = {}
        Dim lstResult As List(Of String) = New List(Of String)()
        Dim dtbSchema As DataTable = Nothing

        If Me.DBType = DBTyp.JET Then
            Dim dbCon As DbConnection = Me.GetDBCon(pstrDBName)
            If dbCon.State <> ConnectionState.Open Then
                dbCon.Open()
            End If
            'Cf. http://www.dotnetspider.com/resources/26518-Quick-Start-Dumping-Schema-Ingres.aspx
            Dim rstRestrictions() As String
            ' The fourth restriction is TABLE_TYPE. It limits the list to user tables, leaving out
            ' views and system tables.
            Dim rstTableRestrictions() As String = New String() {Nothing, Nothing, Nothing, "TABLE"}
            rstRestrictions = rstTableRestrictions
            dtbSchema = dbCon.GetSchema("Tables", rstRestrictions)
            'Link zur DB: https://msdn.microsoft.com/en-us/library/ms254934(v=vs.110).aspx
        ElseIf Me.DBType = DBTyp.SQL Then
            Dim sqlConn As SqlConnection = Me.GetDBCon(pstrDBName)
            Using sqlConn
                sqlConn.Open()
                ' No restriction is used here, so views are listed as well.
                dtbSchema = sqlConn.GetSchema("Tables")
            End Using
        End If

        'Auslesen
        For Each dtr As DataRow In dtbSchema.Rows
            'Quelle: http://www.dotnetspider.com/resources/26518-Quick-Start-Dumping-Schema-Ingres.aspx
            lstResult.Add([CStr](dtr.Item("TABLE_NAME")))
        Next
        result = lstResult.ToArray()
        Return result
    End Function

    ''' <summary>
    ''' Die Methode ?berpr?ft, ob eine Tabelle existiert
    ''' </summary>
    ''' <param name="pstrDBName"></param>
    ''' <param name="pstrTableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTableExists(ByVal pstrDBName As String, ByVal pstrTableName As String) As Boolean
        Dim result As Boolean = False

        'Ermittlung, ob die Tabelle existiert
        Dim arrTableNames() As String = Me.GetTableNamesOfDB(pstrDBName)
        Dim strTestName As String = Me.GetTableName(pstrDBName, pstrTableName)

        'Pr?fen, ob die Tabelle sverbanden ist
        Dim strTableName As String = arrTableNames.FirstOrDefault(Function(str) String.Equals(str, strTestName, StringComparison.InvariantCultureIgnoreCase))
        result = Not String.IsNullOrEmpty(strTableName)
        Return result
    End Function

    Private Sub RemoveMilliSecondsFromDateParams(ByVal pdicParams As Dictionary(Of String, Object))
        If Not IsNothing(pdicParams) Then
            ' A snapshot is iterated because assigning to the dictionary while enumerating it
            ' would throw. The caller's dictionary is changed in place, e.g. 12:30:45.678 becomes
            ' 12:30:45, with Kind kept.
            For Each kv In pdicParams.ToList()
                If TypeOf kv.Value Is Date Then
                    Dim dtm As Date = CDate(kv.Value)
                    pdicParams(kv.Key) = New Date(dtm.Year, dtm.Month, dtm.Day, dtm.Hour, dtm.Minute, dtm.Second, dtm.Kind)
                End If
            Next
        End If
    End Sub

    Private _DatabasePath As String
    Private _DBType As DBTyp
    Private _FirmenNr As Integer
    Private _JETDBConDict As Dictionary(Of String, OleDbConnection)
    Private _JETDBPathsDict As Dictionary(Of String, String)
    'Liste (Dictionary) der JET-Datenbankpfade, ist interessant deshalb, weil |Klient\w9x sich, was die Lage der Datenbank Velvelor.mdb betrifft
    'im Stammverzeichnis des Laufwerks befindet. Daie Bedeutung der Datenbank Velvelor.mdb haben grundlegende Datenbankinformationen wie die, welche Firmen-
    'datenbanken wo liegen. Das heist, man braucht die Datenbank Velvelor.mdb um alle anderen ?ffnen zu k?nnen. Aber be der Belieferungsabhandlung (alias NS),
    'welche ?ber FTP abgewickelt wird, werden die Firmendbeim lokalen Klienten ?berschrieben l?llen, w?hrend Velvelor.mdb auf dem FTP Server verbleibt. Das
    'heist, man in diesem Fall Velvelor.mdb von einem anderen Laufwerk lesen, als die anderen Datenbanken. Zusammengefasst gesagt: Es k?nnen alle mogliche
    'Laufwerke in Kombination in Frage kommen, welche Datenbankpfade ergeben. Das vergroessert die Liste.

    Private _Password As String
    Private _Server As String
    Private _User As String

    Public Property Server() As String
        Get
            Return Me._Server
        End Get
        Set(ByVal value As String)
            Me._Server = value
        End Set
    End Property


    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(ByVal value As String)
            Me._Password = value
        End Set
    End Property

    Public Property User() As String
        Get
            Return Me._User
        End Get
        Set(ByVal value As String)
            Me._User = value
        End Set
    End Property

    Public Sub New()
        _DBType = DBTyp.Undefined
        Me.Clear()
    End Sub
End Class
End Namespace
