' Runs SQL text either against Jet database files through OleDb or against SQL Server through
' SqlClient, and picks the branch from DBType on every call. Callers pass a logical database name.
' GetDBConString turns that name into a Jet file path through GetJETDBPath, which may read the
' path from the FIRMA table in Velvelor.mdb, or into a SQL Server database named Velvelor plus a
' three-digit FirmenNr. On SQL Server, GetTableName also prefixes table names with the database
' name. Jet connections are cached per name and stay open across calls under one lock, while each
' SQL Server call opens and disposes its own connection. Clear creates both caches, and the
' constructor runs it, so it must run before any other member. Shared helpers turn DBNull and
' Nothing field values into defaults.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace Common.VB.Classes
    Public Class DataAccess
        Public Delegate Function CreateEntityFromDataReaderDelegate(pDataReader As IDataReader) As Object

        ''' <summary>
        ''' Every member after JET has the value of SQL or JET, so each DBType comparison below
        ''' treats it exactly like one of those two. Undefined (zero) matches no provider branch.
        ''' </summary>
        Public Enum EnumDBType
            Undefined = 0
            SQL = 1
            JET = 2
            ' The same two providers under the names that other callers use.
            SQLSERVER = SQL
            MSSQL = SQL
            MSSQLDB = SQL
            SQL_Server = SQL
            SQLSrvnative = SQL
            Server = SQL
            Access = JET
            MSAccess = JET
            AccessDB = JET
            MSJetDB = JET
            JETENGINE = JET
            MDBReports = JET
            FileSystem = JET
            FoxPro = JET
            SQLite = JET
            PostgreSQL = JET
        End Enum

        ''' <summary>
        ''' When this is non-empty, GetDBConString returns it unchanged for every database name. All
        ''' names then share one connection target, and Server, User, Password and FirmenNr no
        ''' longer shape the connection string.
        ''' </summary>
        Private _ConnectionString As String
        ''' <summary>
        ''' This folder holds Velvelor.mdb and most derived Jet files. ChangeDriveForJETDB also
        ''' copies its drive letter onto paths read from FIRMA.
        ''' </summary>
        Private _DatabasePath As String
        Private _DBType As EnumDBType = EnumDBType.Undefined
        ''' <summary>
        ''' Formatted as three digits wherever it enters a database name, file extension or Recordnr
        ''' filter; for example, 7 becomes "007".
        ''' </summary>
        Private _FirmenNr As Integer
        ''' <summary>
        ''' Clear sets this to True. It switches on the parameter-order check in CheckSQLParams
        ''' before every Jet command.
        ''' </summary>
        Private _IsJETCompatibilityRequired As Boolean
        ''' <summary>
        ''' Holds one OleDbConnection per database name, with keys compared case-insensitively.
        ''' GetDBCon creates entries unopened, the first command opens them, and they stay open
        ''' until DisposeJETDBConnection or DisposeAllJETDBConnections disposes them.
        ''' </summary>
        Private _JETDBConDict As Generic.Dictionary(Of String, OleDbConnection)
        ''' <summary>
        ''' Guards the connection cache and the check-then-open of a cached connection, so two
        ''' threads do not open the same OleDbConnection at once.
        ''' </summary>
        Private _JETDBConSyncLock As New Object
        ''' <summary>
        ''' Holds the resolved file path per database name, compared case-insensitively.
        ''' GetJETDBPath or InsertJETDBPath fills it, and only Clear empties it.
        ''' </summary>
        Private _JETDBPathsDict As Generic.Dictionary(Of String, String)
        Private _Password As String
        Private _Server As String
        ''' <summary>
        ''' Written into the SQL Server connection string as Connect Timeout; Clear sets it to 30.
        ''' </summary>
        Private _SQLConnectTimeout_sec As Integer
        ''' <summary>
        ''' Rendered as 'True' or 'False' in the SQL Server connection string that GetDBConString
        ''' builds.
        ''' </summary>
        Private _TrustServerCertificate As Boolean
        Private _User As String

        Public Property IsJETCompatibilityRequired() As Boolean
            Get
                Return _IsJETCompatibilityRequired
            End Get
            Set
                _IsJETCompatibilityRequired = Value
            End Set
        End Property

        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set
                _ConnectionString = Value
            End Set
        End Property

        Public Property [DatabasePath]() As String
            Get
                Return _DatabasePath
            End Get
            Set
                _DatabasePath = Value
            End Set
        End Property

        Public Property DBType() As EnumDBType
            Get
                Return _DBType
            End Get
            Set
                _DBType = Value
            End Set
        End Property

        Public Property FirmenNr() As Integer
            Get
                Return _FirmenNr
            End Get
            Set
                _FirmenNr = Value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return _Password
            End Get
            Set
                _Password = Value
            End Set
        End Property

        Public Property Server() As String
            Get
                Return _Server
            End Get
            Set
                _Server = Value
            End Set
        End Property

        Public Property SQLConnectTimeout_sec() As Integer
            Get
                Return _SQLConnectTimeout_sec
            End Get
            Set
                _SQLConnectTimeout_sec = Value
            End Set
        End Property

        Public Property TrustServerCertificate() As Boolean
            Get
                Return _TrustServerCertificate
            End Get
            Set
                _TrustServerCertificate = Value
            End Set
        End Property

        Public Property User() As String
            Get
                Return _User
            End Get
            Set
                _User = Value
            End Set
        End Property

        ''' <summary>
        ''' Clear sets the defaults and also creates the two cache dictionaries. Every other member
        ''' dereferences those dictionaries, so Clear has to run here first.
        ''' </summary>
        Public Sub New()
            Clear()
        End Sub

        'suche in pstrDBName nach der Tabelle pstrTableName und füge die übergebenen Felder dem Table hinzu, pFields=(FieldName, FieldType & Size)
        Public Sub AddFieldsInTable(pstrDBName As String, pstrTableName As String, pFields As Dictionary(Of String, String))
            ' Each field becomes its own ALTER TABLE statement. For example, key Notiz with value
            ' TEXT(50) on table Kunden gives ALTER TABLE [Kunden] ADD Notiz TEXT(50) on Jet, and
            ' [SAdres_Kunden] in place of [Kunden] on SQL Server for database SAdres. Keys and
            ' values go into the SQL as raw text, so they must be a column name and a type clause.
            ' No transaction wraps the loop, so a failing statement leaves the columns added
            ' before it in place.
            If Me.DBType = EnumDBType.JET Then
                ' If the Jet file is missing, the method does nothing and creates no file.
                ' Otherwise it opens a separate connection, not the cached one from GetDBCon, and
                ' closes it at the end.
                If IO.File.Exists(Me.GetJETDBPath(pstrDBName)) Then
                    Using dbCon As New OleDbConnection(Me.GetDBConString(pstrDBName))
                        ' first open the connection
                        dbCon.Open()

                        For Each field As KeyValuePair(Of String, String) In pFields
                            Dim strSQL As String
                            strSQL = "ALTER TABLE [" & Me.GetTableName(pstrDBName, pstrTableName) & "] ADD " & field.Key & " " & field.Value

                            Using cmd As New OleDbCommand(cmdText:=strSQL, connection:=dbCon)
                                cmd.CommandType = CommandType.Text

                                cmd.ExecuteNonQuery()
                            End Using
                        Next

                        dbCon.Close()
                    End Using
                End If
            ElseIf Me.DBType = EnumDBType.SQL Then
                ' This branch has no existence check, so a missing database makes Open throw. With
                ' DBType Undefined neither branch runs and the call does nothing.
                Using dbCon As New SqlConnection(Me.GetDBConString(pstrDBName))
                    ' first open the connection
                    dbCon.Open()

                    For Each field As KeyValuePair(Of String, String) In pFields
                        Dim strSQL As String
                        strSQL = "ALTER TABLE [" & Me.GetTableName(pstrDBName, pstrTableName) & "] ADD " & field.Key & " " & field.Value

                        Using cmd As New SqlCommand(cmdText:=strSQL, connection:=dbCon)
                            cmd.CommandType = CommandType.Text

                            cmd.ExecuteNonQuery()
                        End Using
                    Next

                    dbCon.Close()
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Moves a drive-letter path onto DatabasePath's drive when both have the
        ''' letter-colon-backslash form. For example, DatabasePath D:\Daten and C:\Velv\cdSAdres.007
        ''' give D:\Velv\cdSAdres.007. If DatabasePath starts with a backslash, or either value
        ''' lacks ":\" at characters two and three, the input comes back unchanged. Appending ""
        ''' turns a Nothing input into an empty string.
        ''' </summary>
        Private Function ChangeDriveForJETDB(pstrDateiname As String) As String
            Dim strFilename As String = pstrDateiname & ""

            If Left(Me.DatabasePath, 1) <> "\" Then   ' if Path to databases is not an UnicPath
                ' if Pathinfo of dateipath and dateiname differs check if we can transform it to databasepath's pathinfo
                If Mid(Me.DatabasePath, 2, 2) = ":\" AndAlso Mid(pstrDateiname, 2, 2) = ":\" Then
                    strFilename = Left(Me.DatabasePath, 1) & Mid(pstrDateiname, 2)
                End If
            End If

            Return strFilename
        End Function

        ''' <summary>
        ''' Opens a throwaway connection for the named database and returns True if that succeeds.
        ''' prefstrErrMsg is reset to empty first. Any exception, including one from a malformed
        ''' connection string, gives False with the message from ErrorHelper.GetErrMsg.
        ''' </summary>
        Public Function CheckDBConnection(pstrDBName As String, ByRef prefstrErrMsg As String) As Boolean
            Dim bolResult As Boolean = False
            prefstrErrMsg = ""

            Try
                Dim strConString As String
                Dim dbCon As System.Data.Common.DbConnection

                strConString = GetDBConString(pstrDBName)

                dbCon = Nothing

                ' With DBType Undefined, dbCon stays Nothing, so Open throws and the catch turns
                ' that into False.
                If Me.DBType = EnumDBType.JET Then
                    dbCon = New OleDbConnection(strConString)
                ElseIf Me.DBType = EnumDBType.SQL Then
                    dbCon = New SqlConnection(strConString)
                End If

                ' The connection is always new, never the cached Jet one, so cached connections
                ' are untouched. Using disposes it even when Exit Try leaves early and skips
                ' setting the result to True.
                Using dbCon
                    dbCon.Open()

                    If dbCon.State <> ConnectionState.Open Then
                        ' Error
                        Exit Try
                    End If
                End Using

                bolResult = True
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return bolResult
        End Function

        Private Sub CheckSQLParams(pstrSQL As String, pdicParams As Generic.Dictionary(Of String, Object))
            If Not IsNothing(pdicParams) Then
                If IsJETCompatibilityRequired Then
                    Dim mc As MatchCollection

                    mc = Regex.Matches(input:=pstrSQL, pattern:="@[^, \)]*")

                    Dim lstSQLParams As New Generic.List(Of String)

                    For Each match As Match In mc
                        lstSQLParams.Add(match.Value.TrimStart("@"c))
                    Next

                    Dim lstDictParams As Generic.List(Of String)
                    lstDictParams = (From kvp As KeyValuePair(Of String, Object) In pdicParams.ToList() Select kvp.Key).ToList()

                    For i As Integer = 0 To (lstDictParams.Count - 1)
                        If i < lstSQLParams.Count Then
                            If lstDictParams(i) <> lstSQLParams(i) Then
                                Dim strErrMsg As String

                                strErrMsg = "Unterschiedliche SQL-Parameter" & vbNewLine & vbNewLine

                                strErrMsg = strErrMsg & "SQLParams[" & lstSQLParams.Count.ToString() & "] = {" & String.Join(", ", lstSQLParams) & "}" & vbNewLine & vbNewLine

                                strErrMsg = strErrMsg & "DictParams[" & lstDictParams.Count.ToString() & "] = {" & String.Join(", ", lstDictParams) & "}"

                                Throw New Exception(strErrMsg)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Resets connection settings to their defaults: DBType Undefined, a 30-second timeout, the
        ''' Jet check on and certificate trust off. It then empties both caches. The dictionaries
        ''' are created only while still Nothing, which happens on the constructor's call; later
        ''' calls reuse them.
        ''' </summary>
        Public Sub Clear()
            _Server = ""
            _User = ""
            _Password = ""
            _DatabasePath = ""
            _DBType = EnumDBType.Undefined
            _FirmenNr = 0
            _SQLConnectTimeout_sec = 30
            _IsJETCompatibilityRequired = True
            _TrustServerCertificate = False

            If IsNothing(_JETDBConDict) Then
                _JETDBConDict = New Generic.Dictionary(Of String, OleDbConnection)(StringComparer.InvariantCultureIgnoreCase)
            End If
            ' Cached Jet connections are disposed, not just dropped, so they are closed before the
            ' caches are reset.
            DisposeAllJETDBConnections()

            If IsNothing(_JETDBPathsDict) Then
                _JETDBPathsDict = New Generic.Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            End If
            _JETDBPathsDict.Clear()
        End Sub

        ''' <summary>
        ''' Copies the settings and both caches from sourceObj. The connection cache receives the
        ''' same OleDbConnection objects, not new ones, so both instances share them. Disposing them
        ''' through either instance, for example with Clear, closes connections the other still
        ''' holds.
        ''' </summary>
        Public Sub Copy(sourceObj As DataAccess)
            'Copy all values
            _Server = sourceObj._Server
            _User = sourceObj._User
            _Password = sourceObj._Password
            _DatabasePath = sourceObj._DatabasePath
            _DBType = sourceObj._DBType
            _FirmenNr = sourceObj._FirmenNr
            _SQLConnectTimeout_sec = sourceObj._SQLConnectTimeout_sec
            _IsJETCompatibilityRequired = sourceObj._IsJETCompatibilityRequired
            _TrustServerCertificate = sourceObj._TrustServerCertificate

            _JETDBConDict.Clear()
            For Each kvp As KeyValuePair(Of String, OleDbConnection) In sourceObj._JETDBConDict
                _JETDBConDict(kvp.Key) = kvp.Value
            Next

            _JETDBPathsDict.Clear()
            For Each kvp As KeyValuePair(Of String, String) In sourceObj._JETDBPathsDict
                _JETDBPathsDict(kvp.Key) = kvp.Value
            Next
        End Sub

        ''' <summary>
        ''' Runs a statement and returns the affected-row count from ExecuteNonQuery. With DBType
        ''' Undefined no branch runs and the Integer result is 0. Before anything else, Date values
        ''' in the caller's dictionary are replaced in place by copies truncated to the second.
        ''' </summary>
        Public Function DBNonQuery(pstrDBName As String, pstrSQL As String, pdicParams As Generic.Dictionary(Of String, Object)) As Integer
            RemoveMilliSecondsFromDateParams(pdicParams)

            ' Jet uses the cached, shared connection, which stays open after the call. SQL Server
            ' gets a new connection, which the Using block closes.
            If Me.DBType = EnumDBType.JET Then
                CheckSQLParams(pstrSQL, pdicParams)
                Dim dbJetCon As OleDbConnection

                dbJetCon = CType(Me.GetDBCon(pstrDBName), OleDbConnection)

                ' first open the connection
                SyncLock _JETDBConSyncLock
                    ' Opens the connection only when it is neither open nor already connecting.
                    ' Holding the lock makes the check and the Open one step, so concurrent
                    ' callers do not both open it.
                    If (dbJetCon.State <> ConnectionState.Open) And (dbJetCon.State <> ConnectionState.Connecting) Then
                        dbJetCon.Open()
                    End If
                End SyncLock

                Using cmd As New OleDbCommand(cmdText:=pstrSQL, connection:=dbJetCon)
                    ' Each key gets an @ prefix, so dictionary keys are written without it. A
                    ' Nothing value becomes DBNull.Value, the ADO.NET form of a database NULL.
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If

                    Return cmd.ExecuteNonQuery()
                End Using
            ElseIf Me.DBType = EnumDBType.SQL Then
                ' For SQL Server, GetDBCon returns a fresh connection, so this method owns it and
                ' disposes it here.
                Using dbSqlCon As SqlConnection = CType(Me.GetDBCon(pstrDBName), SqlConnection)
                    ' first open the connection
                    dbSqlCon.Open()

                    Using cmd As New SqlCommand(cmdText:=pstrSQL, connection:=dbSqlCon)
                        If Not IsNothing(pdicParams) Then
                            For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                                cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                            Next
                        End If

                        Return cmd.ExecuteNonQuery()
                    End Using
                End Using
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first column of the first row. ExecuteScalar gives Nothing when no row comes
        ''' back, and the result stays DBNull.Value when DBType is Undefined. GetTableExists and
        ''' GetFirmenNrFromView pass the result through the bracketed CInt/CStr helpers, which map
        ''' both of these to 0 or to an empty string.
        ''' </summary>
        Public Function DBScalar(pstrDBName As String, pstrSQL As String, Optional pdicParams As Generic.Dictionary(Of String, Object) = Nothing) As Object
            Dim objResult As Object = DBNull.Value
            Dim objScalar As Object = DBNull.Value

            RemoveMilliSecondsFromDateParams(pdicParams)

            If Me.DBType = EnumDBType.JET Then
                CheckSQLParams(pstrSQL, pdicParams)
                Dim dbJetCon As OleDbConnection

                dbJetCon = CType(Me.GetDBCon(pstrDBName), OleDbConnection)

                ' first open the connection
                SyncLock _JETDBConSyncLock
                    If (dbJetCon.State <> ConnectionState.Open) And (dbJetCon.State <> ConnectionState.Connecting) Then
                        dbJetCon.Open()
                    End If
                End SyncLock

                Using cmd As New OleDbCommand(cmdText:=pstrSQL, connection:=dbJetCon)
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If

                    objScalar = cmd.ExecuteScalar()
                End Using
            ElseIf Me.DBType = EnumDBType.SQL Then
                Using dbSqlCon As SqlConnection = CType(Me.GetDBCon(pstrDBName), SqlConnection)
                    ' first open the connection
                    dbSqlCon.Open()

                    Using cmd As New SqlCommand(cmdText:=pstrSQL, connection:=dbSqlCon)
                        If Not IsNothing(pdicParams) Then
                            For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                                cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                            Next
                        End If

                        objScalar = cmd.ExecuteScalar()
                    End Using
                End Using
            End If

            objResult = objScalar

            Return objResult
        End Function

        ''' <summary>
        ''' Hands each result row to pfctCreateEntityFromDataReaderFunc and collects what it
        ''' returns, in row order. The delegate gets the live reader positioned on the current row,
        ''' so it must copy values out; the reader closes once the loop ends. A cancelled token
        ''' throws OperationCanceledException before the next row, and the entities built so far are
        ''' discarded.
        ''' </summary>
        Public Function DBSelect(pstrDBName As String, pstrSQL As String, pdicParams As Generic.Dictionary(Of String, Object), pfctCreateEntityFromDataReaderFunc As CreateEntityFromDataReaderDelegate, Optional pCancellationToken As CancellationToken = Nothing) As Generic.List(Of Object)
            Dim lstResult As New Generic.List(Of Object)
            Dim lstEntities As New Generic.List(Of Object)

            RemoveMilliSecondsFromDateParams(pdicParams)

            If Me.DBType = EnumDBType.JET Then
                CheckSQLParams(pstrSQL, pdicParams)
                Dim dbJetCon As OleDbConnection

                dbJetCon = CType(Me.GetDBCon(pstrDBName), OleDbConnection)

                ' first open the connection
                SyncLock _JETDBConSyncLock
                    If (dbJetCon.State <> ConnectionState.Open) And (dbJetCon.State <> ConnectionState.Connecting) Then
                        dbJetCon.Open()
                    End If
                End SyncLock

                Using cmd As New OleDbCommand(cmdText:=pstrSQL, connection:=dbJetCon)
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If

                    Using reader As OleDbDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            ' CancellationToken is a structure, so IsNothing is never true here.
                            ' An omitted token is the default token, which never requests
                            ' cancellation, so ThrowIfCancellationRequested then never throws.
                            If Not IsNothing(pCancellationToken) Then
                                pCancellationToken.ThrowIfCancellationRequested()
                            End If
                            lstEntities.Add(pfctCreateEntityFromDataReaderFunc.Invoke(reader))
                        End While
                    End Using
                End Using
            ElseIf Me.DBType = EnumDBType.SQL Then
                Using dbSqlCon As SqlConnection = CType(Me.GetDBCon(pstrDBName), SqlConnection)
                    ' first open the connection
                    dbSqlCon.Open()

                    Using cmd As New SqlCommand(cmdText:=pstrSQL, connection:=dbSqlCon)
                        If Not IsNothing(pdicParams) Then
                            For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                                cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                            Next
                        End If

                        Using reader As SqlDataReader = cmd.ExecuteReader()
                            While reader.Read()
                                If Not IsNothing(pCancellationToken) Then
                                    pCancellationToken.ThrowIfCancellationRequested()
                                End If
                                lstEntities.Add(pfctCreateEntityFromDataReaderFunc.Invoke(reader))
                            End While
                        End Using
                    End Using
                End Using
            End If

            lstResult = lstEntities

            Return lstResult
        End Function

        ''' <summary>
        ''' Fills a DataSet through a data adapter. Each result set becomes one table, named Table,
        ''' Table1 and so on by the adapter's default. The Jet connection is already open when Fill
        ''' runs, so Fill leaves it open. With DBType Undefined the DataSet comes back empty.
        ''' </summary>
        Public Function DBSelectDS(pstrDBName As String, pstrSQL As String, pdicParams As Generic.Dictionary(Of String, Object)) As DataSet
            Dim dsResult As New DataSet
            Dim dsEntities As New DataSet

            RemoveMilliSecondsFromDateParams(pdicParams)

            If Me.DBType = EnumDBType.JET Then
                CheckSQLParams(pstrSQL, pdicParams)
                Dim dbJetCon As OleDbConnection

                dbJetCon = CType(Me.GetDBCon(pstrDBName), OleDbConnection)

                ' first open the connection
                SyncLock _JETDBConSyncLock
                    If (dbJetCon.State <> ConnectionState.Open) And (dbJetCon.State <> ConnectionState.Connecting) Then
                        dbJetCon.Open()
                    End If
                End SyncLock

                Using cmd As New OleDbCommand(cmdText:=pstrSQL, connection:=dbJetCon)
                    Dim da As New OleDbDataAdapter

                    da.SelectCommand = cmd

                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If

                    da.Fill(dsEntities)
                End Using
            ElseIf Me.DBType = EnumDBType.SQL Then
                Using dbSqlCon As SqlConnection = CType(Me.GetDBCon(pstrDBName), SqlConnection)
                    ' first open the connection
                    dbSqlCon.Open()

                    Using cmd As New SqlCommand(cmdText:=pstrSQL, connection:=dbSqlCon)
                        Dim da As New SqlDataAdapter

                        da.SelectCommand = cmd

                        If Not IsNothing(pdicParams) Then
                            For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                                cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                            Next
                        End If

                        da.Fill(dsEntities)
                    End Using
                End Using
            End If

            dsResult = dsEntities

            Return dsResult
        End Function

        ''' <summary>
        ''' Loops over a ToList snapshot and clears the dictionary afterwards, so nothing is removed
        ''' while it is being enumerated. Holding the lock stops GetDBCon from adding a connection
        ''' partway through.
        ''' </summary>
        Public Sub DisposeAllJETDBConnections()
            SyncLock _JETDBConSyncLock
                For Each item In _JETDBConDict.ToList()
                    Dim jetDbCon As OleDbConnection = item.Value

                    If Not IsNothing(jetDbCon) Then
                        jetDbCon.Dispose()
                    End If
                Next

                _JETDBConDict.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' InsertJETDBPath calls this when a name is pointed at a different file. Removing the
        ''' entry makes the next GetDBCon build a connection for the new path.
        ''' </summary>
        Private Sub DisposeJETDBConnection(pstrDBName As String)
            SyncLock _JETDBConSyncLock
                Dim jetDbCon As OleDbConnection = Nothing

                If _JETDBConDict.TryGetValue(pstrDBName, jetDbCon) Then
                    If Not IsNothing(jetDbCon) Then
                        jetDbCon.Dispose()
                    End If

                    _JETDBConDict.Remove(pstrDBName)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' For Jet, returns the cached connection for the name, creating it unopened on first
        ''' request. Callers open it and must not dispose it, because later calls get the same
        ''' object. For SQL Server, returns a new unopened connection that the caller owns. For
        ''' Undefined, returns Nothing.
        ''' </summary>
        Private Function GetDBCon(pstrDBName As String) As System.Data.Common.DbConnection
            Dim dbCon As System.Data.Common.DbConnection = Nothing

            If Me.DBType = EnumDBType.JET Then
                Dim jetDbCon As OleDbConnection = Nothing

                SyncLock _JETDBConSyncLock
                    If _JETDBConDict.TryGetValue(pstrDBName, jetDbCon) = False Then
                        jetDbCon = New OleDbConnection(Me.GetDBConString(pstrDBName))

                        _JETDBConDict(pstrDBName) = jetDbCon
                    End If
                End SyncLock

                dbCon = jetDbCon
            ElseIf Me.DBType = EnumDBType.SQL Then
                dbCon = New SqlConnection(Me.GetDBConString(pstrDBName))
            End If

            Return dbCon
        End Function

        ''' <summary>
        ''' A non-empty ConnectionString wins outright. For Jet, the result is the file from
        ''' GetJETDBPath behind the Jet 4.0 provider. For SQL Server, the database is Velvelor plus
        ''' the three-digit FirmenNr unless IsGlobalDB is true: SAdres with FirmenNr 7 gives
        ''' Database='Velvelor007', while cd01 gives Database='Velvelor'. Undefined returns an empty
        ''' string.
        ''' </summary>
        Public Function GetDBConString(pstrDBName As String) As String
            Dim strConString As String = ""

            If Not String.IsNullOrEmpty(Me.ConnectionString) Then
                strConString = Me.ConnectionString
            Else
                If Me.DBType = EnumDBType.JET Then
                    Dim strDBPath As String = Me.GetJETDBPath(pstrDBName)

                    strConString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPath
                ElseIf Me.DBType = EnumDBType.SQL Then
                    ' Single quotes in User and Password are doubled so each value stays inside
                    ' its quoted field.
                    strConString = "Server='" & Me.Server & "';User='" & Replace(Me.User, "'", "''") & "';Password='" & Replace(Me.Password, "'", "''") & "';Database='Velvelor"
                    If Not Me.IsGlobalDB(pstrDBName) Then
                        strConString = strConString & Me.FirmenNr.ToString("000")
                    End If
                    strConString = strConString & "';Integrated Security='False';Connect Timeout=" & Me.SQLConnectTimeout_sec.ToString()
                    ' The certificate setting is appended only when the string built so far does
                    ' not already contain that keyword. Any trailing semicolon is trimmed first so
                    ' the separator is not doubled.
                    If Not strConString.Contains("TrustServerCertificate") Then
                        strConString = strConString.TrimEnd(";"c)
                        strConString = strConString & ";TrustServerCertificate='" & Me.TrustServerCertificate.ToString() & "'"
                    End If
                End If
            End If

            Return strConString
        End Function

        ''' <summary>
        ''' The 1=0 filter returns no rows, so only the schema comes back. Column names are returned
        ''' in upper case; for example, Notiz becomes NOTIZ. On SQL Server the table name first gets
        ''' the database prefix from GetTableName. A missing Jet file gives an empty array.
        ''' </summary>
        Public Function GetFieldNameOfTable(pstrDBName As String, pstrTableName As String) As String()
            Dim lstRes As New Generic.List(Of String)
            Dim dtb As DataTable = Nothing
            Dim strSQL As String

            strSQL = "SELECT * FROM [" & Me.GetTableName(pstrDBName, pstrTableName) & "] where 1=0"

            If Me.DBType = EnumDBType.JET Then
                If Not IO.File.Exists(Me.GetJETDBPath(pstrDBName)) Then
                    Return lstRes.ToArray()
                End If

                ' A separate connection is opened and closed here instead of the cached one.
                Using dbCon As New OleDbConnection(Me.GetDBConString(pstrDBName))
                    ' first open the connection
                    If dbCon.State <> ConnectionState.Open Then
                        dbCon.Open()
                    End If

                    Using cmd As New OleDbCommand(cmdText:=strSQL, connection:=dbCon)
                        Using reader As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.KeyInfo)
                            dtb = reader.GetSchemaTable()
                        End Using
                    End Using
                    dbCon.Close()
                End Using
            ElseIf Me.DBType = EnumDBType.SQL Then
                Using dbCon As New SqlConnection(Me.GetDBConString(pstrDBName))
                    ' first open the connection
                    dbCon.Open()

                    Using cmd As New SqlCommand(cmdText:=strSQL, connection:=dbCon)
                        Using reader As SqlDataReader = cmd.ExecuteReader(CommandBehavior.KeyInfo)
                            dtb = reader.GetSchemaTable()
                        End Using
                    End Using
                    dbCon.Close()
                End Using
            End If

            Dim columns As Integer = dtb.Columns.Count

            For Each row As DataRow In dtb.Rows
                Dim name As String = row("ColumnName").ToString()

                lstRes.Add(name.ToUpper())
            Next

            Return lstRes.ToArray()
        End Function

        ''' <summary>
        ''' Works out which FirmenNr a database's data belongs to. Jet reads it from the file
        ''' extension: cdSAdres.012 gives 12, while a .mdb extension fails to parse and gives 0. SQL
        ''' Server finds a view named after the database and reads the number from the database that
        ''' the view selects from.
        ''' </summary>
        Public Function GetFirmenNrFromView(pstrDBName As String) As Integer
            Dim intFirmenNr As Integer = 0

            If Me.DBType = EnumDBType.JET Then
                Int32.TryParse(Mid(IO.Path.GetExtension(Me.GetJETDBPath(pstrDBName)), 2), intFirmenNr)
            ElseIf Me.DBType = EnumDBType.SQL Then
                Dim strGetDBNameSQL As String

                ' @DBName carries pstrDBName followed by [_]%. The brackets make the underscore a
                ' literal in LIKE, so SAdres matches SAdres_Kunden but not SAdresXKunden.
                strGetDBNameSQL = "select top(1) VIEW_DEFINITION from INFORMATION_SCHEMA.VIEWS where TABLE_NAME like @DBName"

                Dim dicParams As New Generic.Dictionary(Of String, Object)

                dicParams.Add("DBName", pstrDBName & "[_]%")

                Dim strViewDef As String = [CStr](Me.DBScalar(pstrDBName, strGetDBNameSQL, dicParams))
                Dim strFirmenNr As String = ""

                ' The bracketed CStr maps DBNull to an empty string, so the else branch covers
                ' both a missing row and a null definition.
                If Not String.IsNullOrEmpty(strViewDef) Then
                    'strViewDef should look like:
                    'SELECT Vorname, Akürzel FROM Mitarb000.dbo.mitarb_Mitarb

                    Dim intPos As Integer

                    ' Trace: in SELECT Vorname FROM Mitarb012.dbo.mitarb_Mitarb, the text after
                    ' FROM is cut at the first dot to Mitarb012. Its last three characters, 012,
                    ' parse to 12. If the parse fails, intFirmenNr stays 0.
                    intPos = strViewDef.IndexOf(" FROM ", StringComparison.InvariantCultureIgnoreCase)
                    If intPos >= 0 Then
                        strFirmenNr = strViewDef.Substring(intPos + " FROM ".Length)

                        intPos = strFirmenNr.IndexOf(".", StringComparison.InvariantCultureIgnoreCase)
                        If intPos >= 0 Then
                            strFirmenNr = strFirmenNr.Substring(0, intPos)
                        End If
                    End If

                    Int32.TryParse(Right(strFirmenNr, 3), intFirmenNr)
                Else
                    'no view found; assume that table is archived for all companies in this database
                    intFirmenNr = If(Me.IsGlobalDB(pstrDBName), 0, Me.FirmenNr)
                End If
            End If

            Return intFirmenNr
        End Function

        ''' <summary>
        ''' Jet gives [path].Table, for example [D:\Daten\cdSAdres.007].Kunden. Any other DBType,
        ''' Undefined included, gives Velvelor plus the three-digit FirmenNr (left out for global
        ''' databases), then .dbo. and the name from GetTableName, for example
        ''' Velvelor007.dbo.SAdres_Kunden.
        ''' </summary>
        Public Function GetFullTableName(pstrDBName As String, pstrTableName As String) As String
            Dim strFullTableName As String = ""
            Dim strDBPart As String = ""

            If Me.DBType = EnumDBType.JET Then
                strDBPart = "[" & Me.GetJETDBPath(pstrDBName) & "]."
            Else
                strDBPart = "Velvelor"
                If Not Me.IsGlobalDB(pstrDBName) Then
                    strDBPart = strDBPart & Me.FirmenNr.ToString("000")
                End If
                strDBPart = strDBPart & ".dbo."
            End If

            strFullTableName = strDBPart & Me.GetTableName(pstrDBName, pstrTableName)

            Return strFullTableName
        End Function

        ''' <summary>
        ''' Resolves the Jet file for a logical name and caches it; unless DBType is JET, the result
        ''' is an empty string. The branches are tried in order, and the first match decides the
        ''' path.
        ''' </summary>
        Public Function GetJETDBPath(pstrDBName As String) As String
            Dim strPath As String = ""

            If Me.DBType = EnumDBType.JET Then
                Dim strJetDBPath As String = ""

                If _JETDBPathsDict.TryGetValue(pstrDBName, strJetDBPath) Then
                    strPath = strJetDBPath
                Else
                    ' These names are looked up in Velvelor.mdb. The FIRMA column of the same
                    ' name, in the row whose Recordnr is the three-digit FirmenNr, holds the path,
                    ' which is then moved onto DatabasePath's drive. Every cache miss opens its
                    ' own connection. A missing row or null column gives an empty path, which is
                    ' cached like any other.
                    If {"Firmen", "SAdres", "SArchi", "SInter", "SKunde", "SLiefe", "SArtik", "SLeist", "Projek", "Repara", "Nachka", "Statis", "Lagerd", "Mitarb"}.Contains(pstrDBName, StringComparer.InvariantCultureIgnoreCase) Then
                        Dim strSQLCD As String

                        strSQLCD = "SELECT " & pstrDBName & " FROM FIRMA WHERE Recordnr=" & Me.FirmenNr.ToString("000")

                        Dim strConStr As String
                        Dim strCD As String = ""

                        strConStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IO.Path.Combine(Me.DatabasePath, "Velvelor.mdb")

                        Using dbCon As New OleDbConnection(strConStr)
                            dbCon.Open()

                            Using cmd As New OleDbCommand(strSQLCD, dbCon)
                                strCD = [CStr](cmd.ExecuteScalar())
                            End Using

                            dbCon.Close()
                        End Using

                        strJetDBPath = ChangeDriveForJETDB(strCD)
                    ElseIf String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) Or (pstrDBName.StartsWith("cd", StringComparison.InvariantCultureIgnoreCase) And IsNumeric(Mid(pstrDBName, 3))) Then
                        strJetDBPath = IO.Path.Combine(Me.DatabasePath, pstrDBName & ".mdb")
                    ElseIf pstrDBName.StartsWith("x", StringComparison.InvariantCultureIgnoreCase) And (pstrDBName.IndexOf("global", StringComparison.InvariantCultureIgnoreCase) > 0) Then
                        strJetDBPath = IO.Path.Combine(Me.DatabasePath, "cd" & pstrDBName & ".mdb")
                    ElseIf String.Equals(pstrDBName, "Waren", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim strSQLCD As String

                        strSQLCD = "SELECT SLeist FROM FIRMA WHERE Recordnr=" & Me.FirmenNr.ToString("000")

                        Dim strConStr As String
                        Dim strCD As String = ""

                        strConStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IO.Path.Combine(Me.DatabasePath, "Velvelor.mdb")

                        Using dbCon As New OleDbConnection(strConStr)
                            dbCon.Open()

                            Using cmd As New OleDbCommand(strSQLCD, dbCon)
                                strCD = [CStr](cmd.ExecuteScalar())
                            End Using

                            dbCon.Close()
                        End Using

                        Dim strLocationWaren As String
                        Dim strFirmenNummer As String

                        strFirmenNummer = Right(strCD, 3)

                        strLocationWaren = IO.Path.GetDirectoryName(strCD)
                        strJetDBPath = IO.Path.Combine(strLocationWaren, "CD" & pstrDBName & "." & strFirmenNummer)
                        strJetDBPath = ChangeDriveForJETDB(strJetDBPath)
                    Else
                        ' Any other name becomes cd, the name, a dot and the three-digit FirmenNr
                        ' in DatabasePath; for example, Kasse with FirmenNr 12 gives cdKasse.012.
                        strJetDBPath = IO.Path.Combine(Me.DatabasePath, "cd" & pstrDBName & "." & Me.FirmenNr.ToString("000"))
                    End If

                    ' Going through InsertJETDBPath keeps a single place that disposes a cached
                    ' connection opened for a different path.
                    InsertJETDBPath(pstrDBName, strJetDBPath)
                    strPath = strJetDBPath
                End If
            End If

            Return strPath
        End Function

        ''' <summary>
        ''' Jet matches the name case-insensitively against the table list, with views included. SQL
        ''' Server asks OBJECT_ID for the prefixed name; a missing object returns NULL, which the
        ''' bracketed CInt turns into 0, giving False.
        ''' </summary>
        Public Function GetTableExists(pstrDBName As String, pstrTableName As String) As Boolean
            Dim bolRes As Boolean = False

            If Me.DBType = EnumDBType.JET Then
                bolRes = Not String.IsNullOrEmpty((From s In Me.GetTableNamesOfDB(pstrDBName, True)
                                                   Where String.Equals(s, pstrTableName, StringComparison.InvariantCultureIgnoreCase)
                                                   Select s).FirstOrDefault())
            Else
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                Dim strTableName As String = Me.GetTableName(pstrDBName, pstrTableName)

                dicParams.Add("TableName", strTableName)

                bolRes = ([CInt](Me.DBScalar(pstrDBName, "SELECT OBJECT_ID(@TableName)", dicParams)) > 0)
            End If

            Return bolRes
        End Function

        ''' <summary>
        ''' Matches case-insensitively against the upper-cased names from GetFieldNameOfTable. A
        ''' missing Jet file yields no names and therefore False.
        ''' </summary>
        Public Function GetTableFieldExists(pstrDBName As String, pstrTableName As String, pstrFieldName As String) As Boolean
            Dim lstTabFields As Generic.List(Of String)
            Dim strFieldName As String
            Dim bolRes As Boolean = False

            lstTabFields = GetFieldNameOfTable(pstrDBName, pstrTableName).ToList()

            strFieldName = (From f In lstTabFields
                            Where String.Equals(f, pstrFieldName, StringComparison.InvariantCultureIgnoreCase)
                            Select f).FirstOrDefault()

            If Not String.IsNullOrEmpty(strFieldName) Then
                bolRes = True
            End If

            Return bolRes
        End Function

        ''' <summary>
        ''' Several logical names map to one SQL Server database (see GetDBConString), so table
        ''' names there carry the database name as a prefix: SAdres and Kunden give SAdres_Kunden.
        ''' Jet and Undefined return the name unchanged.
        ''' </summary>
        Public Function GetTableName(pstrDBName As String, pstrTableName As String) As String
            Dim strAllTableName As String = pstrTableName

            If Me.DBType = EnumDBType.SQL Then
                strAllTableName = pstrDBName & "_" & strAllTableName
            End If

            Return strAllTableName
        End Function

        ''' <summary>
        ''' Jet uses the cached connection and leaves it open. SQL Server returns every table and
        ''' view of the physical database under their prefixed names, not just those belonging to
        ''' pstrDBName. A missing Jet file gives an empty array.
        ''' </summary>
        Public Function GetTableNamesOfDB(pstrDBName As String, Optional pbolIncludeViews As Boolean = True) As String()
            Dim lstTableNames As New Generic.List(Of String)
            Dim tblInf As DataTable = Nothing

            If Me.DBType = EnumDBType.JET Then
                If Not IO.File.Exists(Me.GetJETDBPath(pstrDBName)) Then
                    Return lstTableNames.ToArray()
                End If

                Dim dbCon As System.Data.Common.DbConnection

                dbCon = Me.GetDBCon(pstrDBName)

                If dbCon.State <> ConnectionState.Open Then
                    dbCon.Open()
                End If

                ' The fourth restriction is TABLE_TYPE, so on Jet only rows of type TABLE come
                ' back.
                Dim JetRestrictions() As String = New String() {Nothing, Nothing, Nothing, "TABLE"}
                tblInf = dbCon.GetSchema("Tables", JetRestrictions)
            ElseIf Me.DBType = EnumDBType.SQL Then
                Using dbCon As SqlConnection = CType(Me.GetDBCon(pstrDBName), SqlConnection)
                    dbCon.Open()

                    tblInf = dbCon.GetSchema("Tables")
                End Using
            End If

            For Each r As DataRow In tblInf.Rows
                Dim strTableName As String = [CStr](r.Item("TABLE_NAME"))
                Dim strTableType As String = [CStr](r.Item("TABLE_TYPE"))

                ' Rows of type VIEW are dropped unless views are requested; all other types pass.
                If pbolIncludeViews Or Not String.Equals(strTableType, "VIEW", StringComparison.OrdinalIgnoreCase) Then
                    lstTableNames.Add(strTableName)
                End If
            Next

            Return lstTableNames.ToArray()
        End Function

        ''' <summary>
        ''' Stores the path for a name. If a different path was cached (ignoring case), the
        ''' connection cached for that name is disposed first, so the next command reopens on the
        ''' new file. The same path keeps the existing connection.
        ''' </summary>
        Public Sub InsertJETDBPath(pstrDBName As String, pstrJETDBPath As String)
            Dim strJETDBPath As String = ""

            If _JETDBPathsDict.TryGetValue(pstrDBName, strJETDBPath) Then
                If Not String.Equals(strJETDBPath, pstrJETDBPath, StringComparison.InvariantCultureIgnoreCase) Then
                    Me.DisposeJETDBConnection(pstrDBName)
                End If
            End If

            _JETDBPathsDict(pstrDBName) = pstrJETDBPath
        End Sub

        ''' <summary>
        ''' Velvelor, cd01 and xglobal count as global. SAdres, cd (nothing numeric follows) and
        ''' xAbc do not. Global databases get no FirmenNr in their SQL Server database name and, on
        ''' Jet, live as .mdb files in DatabasePath.
        ''' </summary>
        Public Function IsGlobalDB(pstrDBName As String) As Boolean
            If String.IsNullOrEmpty(pstrDBName) Then
                Return False
            Else
                Return String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) Or
                    (pstrDBName.StartsWith("cd", StringComparison.InvariantCultureIgnoreCase) And IsNumeric(Mid(pstrDBName, 3))) Or
                    (pstrDBName.StartsWith("x", StringComparison.InvariantCultureIgnoreCase) And (pstrDBName.IndexOf("global", StringComparison.InvariantCultureIgnoreCase) > 0))
            End If
        End Function

        ''' <summary>
        ''' Truncates every Date value in the caller's dictionary to whole seconds and keeps its
        ''' Kind: 12:30:15.678 becomes 12:30:15. The keys are walked over a ToList snapshot because
        ''' assigning into the dictionary while enumerating it would throw.
        ''' </summary>
        Private Sub RemoveMilliSecondsFromDateParams(pdicParams As Generic.Dictionary(Of String, Object))
            If Not IsNothing(pdicParams) Then
                For Each kvp As KeyValuePair(Of String, Object) In pdicParams.ToList()
                    If TypeOf kvp.Value Is Date Then
                        Dim dtm As Date

                        dtm = CDate(kvp.Value)
                        pdicParams(kvp.Key) = New Date(dtm.Year, dtm.Month, dtm.Day, dtm.Hour, dtm.Minute, dtm.Second, dtm.Kind)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' These bracketed shared helpers map Nothing and DBNull to a default (False, 0 or an empty
        ''' string) and otherwise apply the VB conversion of the same name. Inside this class,
        ''' [CInt] means the helper while plain CInt is the language conversion. Other values
        ''' convert as usual and can throw; for example, [CByte](300) overflows.
        ''' </summary>
        Public Shared Function [CBool](pDBField As Object) As Boolean
            Dim bolRes As Boolean

            ' Both null tests always run, since Or does not short-circuit and each test accepts
            ' any value. AndAlso keeps the conversion from running on a null.
            bolRes = Not (IsNothing(pDBField) Or IsDBNull(pDBField)) AndAlso CBool(pDBField)

            Return bolRes
        End Function

        Public Shared Function [CByte](pDBField As Object) As Byte
            Dim bytRes As Byte

            bytRes = If(IsNothing(pDBField) Or IsDBNull(pDBField), CByte(0), CByte(pDBField))

            Return bytRes
        End Function

        Public Const EMPTY_DATE As Date = #1/1/1900#

        ''' <summary>
        ''' Unlike the other helpers, this returns Nothing for DBNull instead of a default value, so
        ''' callers can tell that a date is missing. A Nothing input also gives Nothing.
        ''' </summary>
        Public Shared Function [CDate](pDBField As Object) As Date?
            Dim result As Date?

            If Not IsDBNull(pDBField) Then
                result = CType(pDBField, Date?)
            Else
                result = Nothing
            End If

            Return result
        End Function

        Public Shared Function [CDbl](pDBField As Object) As Double
            Dim dblRes As Double

            dblRes = If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CDbl(pDBField))

            Return dblRes
        End Function

        ''' <summary>
        ''' Non-null values go through CInt, which rounds halves to even: 2.5 gives 2 and 3.5 gives
        ''' 4.
        ''' </summary>
        Public Shared Function [CInt](pDBField As Object) As Integer
            Dim dblRes As Integer

            dblRes = If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CInt(pDBField))

            Return dblRes
        End Function

        Public Shared Function [CLng](pDBField As Object) As Long
            Dim lngRes As Long

            lngRes = If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CLng(pDBField))

            Return lngRes
        End Function

        ''' <summary>
        ''' This class uses this helper for scalar results, so a missing or null value reads as an
        ''' empty string.
        ''' </summary>
        Public Shared Function [CStr](pDBField As Object) As String
            Dim strRes As String

            strRes = If(IsNothing(pDBField) Or IsDBNull(pDBField), "", CStr(pDBField))

            Return strRes
        End Function

    End Class

End Namespace
