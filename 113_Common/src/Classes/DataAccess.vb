' Runs database work against one of two providers chosen by DBType: Jet files through OLE DB, or
' SQL Server through SqlClient. Connection strings and Jet file paths are built from the instance
' settings (ConnectionString, DatabasePath, Server, User, Password, FirmenNr, timeout) and a
' logical database name. Jet paths are cached in _JETDBPathsDict, and Jet connections are cached
' in _JETDBConDict and stay open across calls; SQL connections are created and disposed per call.
' The query methods strip milliseconds from Date parameters, get a connection from GetDBCon, bind
' the dictionary entries as @-prefixed parameters and run the statement. DBType must be set before
' any query; with Undefined the query methods run nothing and return DBNull or empty results.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.IO

Namespace Classes
''' <summary>
''' Klasse zur Behandlung von Datenbank-Operationen
''' </summary>
''' <remarks></remarks>
Public Class DataAccess
    Public Const EMPTY_DATE As Date = #01/01/1900#

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' Clear also creates both cache dictionaries. Without this call those fields stay Nothing,
        ' and GetDBCon, GetJETDBPath and InsertJETDBPath would fail on first use.
        Clear()
    End Sub

    ''' <summary>
    ''' The bracketed name lets this shared helper reuse the VB conversion keyword's name, and
    ''' bracketed calls inside this class reach it. Nothing and DBNull both give False; any other
    ''' value goes through CType, which throws for values that cannot convert to Boolean.
    ''' </summary>
    Public Shared Function [CBool](ByVal pDBField As Object) As [Boolean]
        Return (Not (IsNothing(pDBField) Or IsDBNull(pDBField)) AndAlso CType(pDBField, [Boolean]))
    End Function

    ''' <summary>
    ''' Nothing and DBNull give 0; other values are converted with CType, so out-of-range numbers
    ''' such as 300 throw an overflow.
    ''' </summary>
    Public Shared Function [CByte](ByVal pDBField As Object) As [Byte]
        Return If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CType(pDBField, [Byte]))
    End Function

    ''' <summary>
    ''' Only DBNull is mapped explicitly, to a Nothing result; a boxed DateTime becomes a Nullable
    ''' that has a value. Unlike the other helpers, there is no 1900 or zero fallback, so callers
    ''' must handle Nothing.
    ''' </summary>
    Public Shared Function [CDate](ByVal pDBField As Object) As System.Nullable(Of DateTime)
        Return If(Not IsDBNull(pDBField), CType(pDBField, System.Nullable(Of DateTime)), Nothing)
    End Function

    ''' <summary>
    ''' Nothing and DBNull give 0.0, so a missing value cannot be told apart from a stored zero.
    ''' </summary>
    Public Shared Function [CDbl](ByVal pDBField As Object) As [Double]
        Return If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CType(pDBField, [Double]))
    End Function

    ''' <summary>
    ''' Nothing and DBNull give 0. GetTableExists relies on this to turn an OBJECT_ID result of NULL
    ''' into 0.
    ''' </summary>
    Public Shared Function [CInt](ByVal pDBField As Object) As Integer
        Return If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CType(pDBField, Integer))
    End Function

    ''' <summary>
    ''' Nothing and DBNull give 0; other values go through CType to Long.
    ''' </summary>
    Public Shared Function [CLng](ByVal pDBField As Object) As Long
        Return If(IsNothing(pDBField) Or IsDBNull(pDBField), 0, CType(pDBField, Long))
    End Function

    ''' <summary>
    ''' Nothing and DBNull give String.Empty. GetJETDBPath uses this when the FIRMA lookup finds no
    ''' row, because ExecuteScalar then returns Nothing.
    ''' </summary>
    Public Shared Function [CStr](ByVal pDBField As Object) As [String]
        Return If(IsNothing(pDBField) Or IsDBNull(pDBField), String.Empty, CType(pDBField, [String]))
    End Function

    ''' <summary>
    ''' Moves a stored Jet file path onto the drive of DatabasePath. The swap happens only when both
    ''' paths start with a drive letter followed by ":\". Example: DatabasePath "D:\Data" and stored
    ''' path "C:\App\cdKunde.007" give "D:\App\cdKunde.007". UNC paths or relative paths on either
    ''' side leave the name unchanged.
    ''' </summary>
    Private Function ChangeDriveForJETDB(ByVal pstrDateiname As String) As String
        ' A Nothing argument becomes String.Empty, so callers always get a string back.
        Dim strDateiname As String = If(pstrDateiname IsNot Nothing, pstrDateiname, String.Empty)
        If Not Left(Me.DatabasePath, 1) = "\" AndAlso Mid(Me.DatabasePath, 2, 2) = ":\" _
            AndAlso Mid(pstrDateiname, 2, 2) = ":\" Then
            ' Keeps everything from the colon onward and replaces only the first character with
            ' the drive letter of DatabasePath.
            strDateiname = Left(Me.DatabasePath, 1) & Mid(pstrDateiname, 2)
        End If
        Return strDateiname
    End Function

    ''' <summary>
    ''' Prüft eine Datenbankverbindung
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung</param>
    ''' <returns>True oder False</returns>
    Public Function CheckDBConnection(ByVal pstrDBName As String, ByRef prefstrErrMsg As String) As Boolean
        ' Starts as False, so every path that leaves the Try early reports failure.
        Dim blnRetVal As Boolean = False
        prefstrErrMsg = String.Empty

        Try
            ' A non-empty ConnectionString property overrides the derived string here, as it does
            ' everywhere else.
            Dim strDBConString As String = GetDBConString(pstrDBName)

            ' This is a separate, uncached connection, so the check neither opens nor disposes an
            ' entry in _JETDBConDict.
            Dim con As DbConnection = Nothing
            If DBType = EnumDBType.JET Then
                con = New OleDbConnection(strDBConString)
            ElseIf DBType = EnumDBType.SQL Then
                con = New SqlConnection(strDBConString)
            End If

            Using con
                con.Open()
                ' If Open returns but the state is not Open, Exit Try leaves the Using (which
                ' disposes the connection) and skips the success flag. The call then returns False
                ' with an empty message.
                If Not con.State = ConnectionState.Open Then
                    Exit Try
                End If
            End Using

            blnRetVal = True
        Catch ex As Exception
            ' Any exception from building, opening or disposing the connection is turned into a
            ' message, and the method returns False instead of throwing.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return blnRetVal
    End Function

    ''' <summary>
    ''' Checks that the dictionary keys appear in the same order as the @-placeholders in the
    ''' statement. Order matters because the OLE DB provider binds parameters by position, not by
    ''' name. A Nothing dictionary skips the check.
    ''' </summary>
    Private Sub CheckSQLParams(ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object))
        If IsNothing(pdicParams) Then
            Exit Sub
        End If

        ' The pattern takes "@" and every character that follows up to a comma, space or ")". For
        ' example, "WHERE a=@A AND (b=@B)" yields "@A" and "@B".
        Dim matches As MatchCollection = Regex.Matches(pstrSQL, "@[^, \)]*")
        Dim lstSQLParams As New List(Of String)
        For Each ele As Match In matches
            lstSQLParams.Add(ele.Value.TrimStart("@"c))
        Next
        ' The keys are read in the dictionary's enumeration order. That is the order in which the
        ' command methods add them as parameters.
        Dim lstDictParams As List(Of String) = (From kvp As KeyValuePair(Of String, Object) In pdicParams.ToList Select kvp.Key).ToList

        For i = 0 To lstDictParams.Count - 1
            ' Only positions present in both lists are compared. Example: placeholders {A, B} and
            ' keys {B, A} fail at index 0 and throw. Extra keys or extra placeholders beyond the
            ' shorter list are not reported.
            If i < lstSQLParams.Count AndAlso Not lstDictParams(i) = lstSQLParams(i) Then
                Dim msg As String = "Unterschiedliche SQL-Parameter" & vbCrLf & vbCrLf
                msg &= "SQLParams[" & lstSQLParams.Count.ToString & "] = {" & String.Join(", ", lstSQLParams) & "}" & vbCrLf & vbCrLf
                msg &= "DictParams[" & lstDictParams.Count.ToString & "] = {" & String.Join(", ", lstDictParams) & "}"

                Throw New Exception(msg)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Datenbank-Zugriffsparameter löschen
    ''' </summary>
    Public Sub Clear()
        ' Resets every setting to its empty state; DBType becomes Undefined, so queries run
        ' nothing until it is set again.
        _Server = String.Empty
        _User = String.Empty
        _Password = String.Empty
        _DatabasePath = String.Empty
        _DBType = EnumDBType.Undefined
        _ConnectionString = String.Empty
        _FirmenNr = 0
        ' The default SQL connect timeout is 30 seconds. GetDBConString appends it as "Connect
        ' Timeout=30".
        _SQLConnectTimeout_sec = 30

        'If Nothing then create
        If IsNothing(_JETDBConDict) Then
            ' Keys are case-insensitive, so "Kunde" and "KUNDE" share one cached connection.
            _JETDBConDict = New Dictionary(Of String, System.Data.OleDb.OleDbConnection)(StringComparer.InvariantCultureIgnoreCase)
        End If
        'Clear Connection-Dictionary and dispose Connections
        DisposeAllJETDBConnections()

        'If Nothing then create
        If IsNothing(_JETDBPathsDict) Then
            _JETDBPathsDict = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        End If
        'Clear Dictionary
        _JETDBPathsDict.Clear()
    End Sub

    ''' <summary>
    ''' Datenbank-Zugriffsparameter kopieren
    ''' </summary>
    Public Sub Copy(ByVal sourceObj As DataAccess)
        ' Copies the settings field by field; a Nothing source throws here before anything
        ' changes.
        Me._Server = sourceObj._Server
        Me._User = sourceObj._User
        Me._Password = sourceObj._Password
        Me._DatabasePath = sourceObj._DatabasePath
        Me._DBType = sourceObj._DBType
        Me._ConnectionString = sourceObj._ConnectionString
        Me._FirmenNr = sourceObj._FirmenNr
        Me._SQLConnectTimeout_sec = sourceObj._SQLConnectTimeout_sec
        ' This instance's own cached connections are disposed before the source's entries replace
        ' them.
        Me.DisposeAllJETDBConnections()
        For Each kvp As KeyValuePair(Of String, OleDbConnection) In sourceObj._JETDBConDict
            ' New, unopened connections are built from the source's connection strings. The two
            ' instances therefore never share a connection object, and disposing one does not
            ' close the other.
            Me._JETDBConDict(kvp.Key) = New OleDbConnection(kvp.Value.ConnectionString)
        Next
        ' The path cache is copied entry by entry, so later InsertJETDBPath calls on either
        ' instance do not affect the other.
        Me._JETDBPathsDict.Clear()
        For Each kvp As KeyValuePair(Of String, String) In sourceObj._JETDBPathsDict
            Me._JETDBPathsDict(kvp.Key) = kvp.Value
        Next
    End Sub

    ''' <summary>
    ''' Datenbank-Verbindung öffnen und NonQuery- SQL-Statement ausführen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrSQL">SQL-Statement</param>
    ''' <param name="pdicParams">SQL-Params-Statement</param>
    Public Sub DBNonQuery(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object))
        ' Trims Date values in the caller's dictionary in place; the caller sees the trimmed
        ' values after the call.
        RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = EnumDBType.JET Then
            ' The Jet connection comes from the cache and is not disposed here. It stays open for
            ' later calls on the same database name until Clear, Copy or a path change disposes
            ' it.
            Dim CON As OleDbConnection = GetDBCon(pstrDBName)
            If CON.State <> ConnectionState.Open Then
                CON.Open()
            End If
            Using cmd As New OleDbCommand(pstrSQL, CON)
                If Not IsNothing(pdicParams) Then
                    For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                        ' Keys are given without "@" and gain it here; for example "Id" becomes
                        ' "@Id". Nothing values are sent as DBNull. For Jet the names are not used
                        ' for binding, so key order must match placeholder order.
                        cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                    Next
                End If
                cmd.ExecuteNonQuery()
            End Using
        ElseIf DBType = EnumDBType.SQL Then
            ' In SQL mode GetDBCon returns a new SqlConnection on every call, so the Using owns it
            ' and disposes it after the statement.
            Using CON As SqlConnection = GetDBCon(pstrDBName)
                CON.Open()
                Using cmd As New SqlCommand(pstrSQL, CON)
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Datenbank-Verbindung öffnen und SQL-Statement ausführen,
    ''' das als Ergebnis einen Skalarwert liefert
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrSQL">SQL-Statement</param>
    ''' <param name="pdicParams">SQL-Params-Statement</param>
    ''' <returns>Ergebnis des SQl-Statements</returns>
    Public Function DBScalar(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object)) As Object
        ' DBNull is the result when DBType is neither JET nor SQL, because no branch runs.
        Dim retValue As Object = DBNull.Value
        Dim objResult As Object = DBNull.Value
        RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = EnumDBType.JET Then
            Dim CON As OleDbConnection = GetDBCon(pstrDBName)
            If CON.State <> ConnectionState.Open Then
                CON.Open()
            End If
            Using cmd As New OleDbCommand(pstrSQL, CON)
                If Not IsNothing(pdicParams) Then
                    For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                        cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                    Next
                End If
                ' ExecuteScalar returns the first column of the first row, Nothing when there are
                ' no rows, and DBNull for a NULL value. Callers typically pass the result through
                ' the shared C* helpers, which treat Nothing and DBNull alike.
                objResult = cmd.ExecuteScalar
            End Using
        ElseIf DBType = EnumDBType.SQL Then
            Using CON As SqlConnection = GetDBCon(pstrDBName)
                CON.Open()
                Using cmd As New SqlCommand(pstrSQL, CON)
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If
                    objResult = cmd.ExecuteScalar
                End Using
            End Using
        End If

        retValue = objResult
        Return retValue
    End Function

    ''' <summary>
    ''' Datenbank-Verbindung öffnen und Select-SQL-Statement ausführen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrSQL">SQL-Statement</param>
    ''' <param name="pdicParams">SQL-Params-Statement</param>
    ''' <param name="pfctCreateEntityFromDataReaderFunc">Funktion zum Anlegen eines Entity</param>
    ''' <returns>Liste der Entities</returns>
    ''' <remarks></remarks>
    Public Delegate Function CreateEntityFromDataReaderDelegate(ByVal pDataReader As IDataReader) As [Object]
    ''' <summary>
    ''' Calls the delegate once per row while the reader is positioned on that row. The delegate
    ''' must copy the values it needs at that point, because the reader is disposed after the loop.
    ''' The list keeps row order and is empty when there are no rows.
    ''' </summary>
    Public Function DBSelect(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByVal pfctCreateEntityFromDataReaderFunc As CreateEntityFromDataReaderDelegate) As List(Of Object)
        Dim retValue As New List(Of [Object])
        Dim tmpRetValue As New List(Of [Object])
        RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = EnumDBType.JET Then
            Dim CON As OleDbConnection = GetDBCon(pstrDBName)
            If CON.State <> ConnectionState.Open Then
                CON.Open()
            End If
            Using cmd As New OleDbCommand(pstrSQL, CON)
                If Not IsNothing(pdicParams) Then
                    For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                        cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                    Next
                End If
                Using dr As OleDbDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        ' The delegate's return value is stored as is, including Nothing, so the
                        ' list has exactly one entry per row read.
                        tmpRetValue.Add(pfctCreateEntityFromDataReaderFunc(dr))
                    End While
                End Using
            End Using
        ElseIf DBType = EnumDBType.SQL Then
            ' The cast succeeds because GetDBCon creates a SqlConnection in SQL mode; End Using
            ' disposes it after the reader is closed.
            Using CON As SqlConnection = GetDBCon(pstrDBName)
                CON.Open()
                Using cmd As New SqlCommand(pstrSQL, CON)
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            tmpRetValue.Add(pfctCreateEntityFromDataReaderFunc(dr))
                        End While
                    End Using
                End Using
            End Using
        End If

        retValue = tmpRetValue
        Return retValue
    End Function

    ''' <summary>
    ''' Datenbank-Verbindung öffnen und Select-SQL-Statement ausführen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrSQL">SQL-Statement</param>
    ''' <param name="pdicParams">SQL-Params-Statement</param>
    ''' <returns>Datenset</returns>
    ''' <remarks></remarks>
    Public Function DBSelectDS(ByVal pstrDBName As String, ByVal pstrSQL As String, ByVal pdicParams As Dictionary(Of String, Object)) As DataSet
        ' Returns a DataSet filled by a data adapter. With no rows it still holds the table
        ' schema, and when DBType is Undefined it is an empty DataSet.
        Dim retValue As New DataSet
        Dim tmpRetValue As New DataSet
        RemoveMilliSecondsFromDateParams(pdicParams)

        If DBType = EnumDBType.JET Then
            Dim CON As OleDbConnection = GetDBCon(pstrDBName)
            If CON.State <> ConnectionState.Open Then
                CON.Open()
            End If
            Using cmd As New OleDbCommand(pstrSQL, CON)
                Dim da As New OleDbDataAdapter
                ' The adapter uses this same command object, so parameters added after this
                ' assignment still take part in Fill.
                da.SelectCommand = cmd
                If Not IsNothing(pdicParams) Then
                    For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                        cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                    Next
                End If
                ' The connection is already open, so Fill leaves it open afterwards and the cached
                ' Jet connection stays usable.
                da.Fill(tmpRetValue)
            End Using
        ElseIf DBType = EnumDBType.SQL Then
            Using CON As SqlConnection = GetDBCon(pstrDBName)
                CON.Open()
                Using cmd As New SqlCommand(pstrSQL, CON)
                    Dim da As New SqlDataAdapter
                    da.SelectCommand = cmd
                    If Not IsNothing(pdicParams) Then
                        For Each kvp As KeyValuePair(Of String, Object) In pdicParams
                            cmd.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                        Next
                    End If
                    ' Fill names the result tables "Table", "Table1" and so on, in the order the
                    ' statement returns result sets.
                    da.Fill(tmpRetValue)
                End Using
            End Using
        End If

        retValue = tmpRetValue
        Return retValue
    End Function

    ''' <summary>
    ''' Liste der OleDb-Connections disposen und Liste löschen
    ''' </summary>
    Public Sub DisposeAllJETDBConnections()
        'dispose all created Connections and clear Dictionary
        SyncLock Me
            ' The loop runs over a snapshot list and the dictionary is cleared once afterwards, so
            ' nothing is removed while it is being enumerated.
            For Each kvp As KeyValuePair(Of String, OleDbConnection) In _JETDBConDict.ToList
                Dim CON As System.Data.OleDb.OleDbConnection = kvp.Value
                If Not IsNothing(CON) Then
                    CON.Dispose()
                End If
            Next
            _JETDBConDict.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Used when the cached path of one database name changes. Removing the entry makes the next
    ''' GetDBCon build a connection for the new path. Names with no cached connection are ignored.
    ''' </summary>
    Private Sub DisposeJETDBConnection(ByVal pstrDBName As String)
        'dispose connection and remove from dictionary
        SyncLock Me
            Dim CON As System.Data.OleDb.OleDbConnection = Nothing
            If _JETDBConDict.TryGetValue(pstrDBName, CON) Then
                If Not IsNothing(CON) Then
                    CON.Dispose()
                End If
                _JETDBConDict.Remove(pstrDBName)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Jet connections are created lazily, one per database name, and stay owned by the cache;
    ''' callers must not dispose them. SQL connections are new on every call, and the caller must
    ''' dispose them. Undefined returns Nothing.
    ''' </summary>
    Private Function GetDBCon(ByVal pstrDBName As String) As DbConnection
        Dim retValue As DbConnection = Nothing

        If DBType = EnumDBType.JET Then
            Dim CON As OleDbConnection = Nothing
            If Not _JETDBConDict.TryGetValue(pstrDBName, CON) Then
                ' The connection string is fixed when the connection is created. A later path
                ' change reaches it only through InsertJETDBPath, which disposes this entry.
                CON = New OleDbConnection(GetDBConString(pstrDBName))
                _JETDBConDict(pstrDBName) = CON
            End If
            retValue = CON
        ElseIf DBType = EnumDBType.SQL Then
            retValue = New SqlConnection(GetDBConString(pstrDBName))
        End If

        Return retValue
    End Function

    ''' <summary>
    ''' ConnectionString des Datenbank-Namens abrufen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <returns>ConnectionString</returns>
    ''' <remarks></remarks>
    Public Function GetDBConString(ByVal pstrDBName As String) As String
        ' Empty result when ConnectionString is empty and DBType is Undefined.
        Dim sRetVal As String

        sRetVal = ""
        If Not String.IsNullOrEmpty(Me.ConnectionString) Then
            ' A non-empty ConnectionString is returned for every database name and both types, so
            ' all names then reach the same database.
            sRetVal = Me.ConnectionString
        ElseIf Me.DBType = EnumDBType.JET Then
            Dim strDBPath As String = GetJETDBPath(pstrDBName)
            ' For Jet each logical name maps to its own file, found through GetJETDBPath and its
            ' cache.
            sRetVal = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBPath
        ElseIf Me.DBType = EnumDBType.SQL Then
            ' Single quotes in User and Password are doubled so that a quote inside the value does
            ' not end the quoted value.
            sRetVal = "Server='" & Me.Server & "';" &
                "User='" & Replace(Me.User, "'", "''") & "';" &
                "Password='" & Replace(Me.Password, "'", "''") & "';" &
                "Database='Velvelor"
            ' The SQL database name is the fixed prefix, plus FirmenNr as three digits unless the
            ' name is exempt. Exempt names are: the prefix name itself, "cd" followed by a number
            ' (e.g. "cd12"), and names starting with "x" that contain "global". Every other
            ' logical name shares the same company database, so the logical name survives only as
            ' a table-name prefix (see GetTableName).
            If Not String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) _
                    And Not (pstrDBName.StartsWith("cd", StringComparison.InvariantCultureIgnoreCase) _
                        And IsNumeric(Mid(pstrDBName, 3))) _
                    And Not (pstrDBName.StartsWith("x", StringComparison.InvariantCultureIgnoreCase) _
                        And pstrDBName.IndexOf("global", StringComparison.InvariantCultureIgnoreCase) > 0) Then

                ' FirmenNr 7 gives "007". Values of 1000 or more keep all their digits, e.g.
                ' "1234".
                sRetVal &= Me.FirmenNr.ToString("000")
            End If
            sRetVal &= "';" &
                "Integrated Security='False';" &
                "Connect Timeout=" & Me.SQLConnectTimeout_sec.ToString
        End If

        Return sRetVal
    End Function

    ''' <summary>
    ''' vollständigen Table-Namen abrufen (inkl. JET-DB-Pfad)
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrTableName">Table-Name</param>
    ''' <returns>vollständiger Table-Name</returns>
    ''' <remarks></remarks>
    Public Function GetFullTableName(ByVal pstrDBName As String, ByVal pstrTableName As String) As String
        Dim stRetVal As String = String.Empty
        Dim strDBStr As String = String.Empty
        If Me.DBType = EnumDBType.JET Then
            strDBStr = "[" & GetJETDBPath(pstrDBName) & "]."
        Else
            ' Only the exact prefix name skips the company suffix here. The cd-number and x-global
            ' exemptions used by GetDBConString are not applied in this method. The Else branch
            ' also covers Undefined.
            strDBStr = "Velvelor"
            If Not String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) Then
                strDBStr &= Me.FirmenNr.ToString("000")
            End If
            strDBStr &= ".dbo."
        End If
        stRetVal = strDBStr & GetTableName(pstrDBName, pstrTableName)
        Return stRetVal
    End Function

    ''' <summary>
    ''' JET-DB-Pfad abrufen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <returns>JET-DB-Pfad</returns>
    ''' <remarks></remarks>
    Public Function GetJETDBPath(ByVal pstrDBName As String) As String
        ' Returns a cached path first; otherwise it derives one by the rules below and caches it.
        ' Returns empty for any DBType other than JET.
        Dim stRetVal As String = String.Empty

        If Me.DBType = EnumDBType.JET Then
            Dim strDBPath As String = String.Empty
            If _JETDBPathsDict.TryGetValue(pstrDBName, strDBPath) Then
                stRetVal = strDBPath
            Else
                Dim tmpKeysTable_Instance As String() = _
                 {
                    "Firmen",
                    "SAdres",
                    "SArchi",
                    "SInter",
                    "SKunde",
                    "SLiefe",
                    "SArtik",
                    "SLeist",
                    "Projek",
                    "Repara",
                    "Nachka",
                    "Statis",
                    "Lagerd",
                    "Mitarb"
                 }
                'Where table instance: db name must equal table name
                If tmpKeysTable_Instance.Contains(pstrDBName, StringComparer.InvariantCultureIgnoreCase) Then
                    'get jet-db path from mdb-firmen-table
                    Dim strSQL As String = "SELECT " & pstrDBName & " FROM FIRMA WHERE Recordnr=" & FirmenNr.ToString("000")
                    ' The lookup reads the main .mdb in DatabasePath through its own short-lived
                    ' connection, not the cache. The column read has the same name as the
                    ' database, and FirmenNr is formatted with three digits as the Recordnr value.
                    Dim strJetDbCon As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(DatabasePath, "Velvelor.mdb")
                    Dim retString As String = ""
                    Using CON As OleDbConnection = New OleDbConnection(strJetDbCon)
                        CON.Open()
                        Using cmd As OleDbCommand = New OleDbCommand(strSQL, CON)
                            ' The bracketed call is this class's CStr, so a missing row or a Null
                            ' cell gives an empty path, which is then cached as empty.
                            retString = [CStr](cmd.ExecuteScalar)
                        End Using
                        CON.Close()
                    End Using

                    stRetVal = ChangeDriveForJETDB(retString)
                ElseIf String.Equals(pstrDBName, "velvelor", StringComparison.InvariantCultureIgnoreCase) _
                  Or (pstrDBName.StartsWith("cd", StringComparison.InvariantCultureIgnoreCase) _
                  And IsNumeric(Mid(pstrDBName, 3))) Then
                    ' The prefix database and "cd" plus digits live directly in DatabasePath as
                    ' "<name>.mdb", e.g. "cd12" gives "cd12.mdb".
                    stRetVal = Path.Combine(DatabasePath, pstrDBName & ".mdb")
                ElseIf pstrDBName.StartsWith("x", StringComparison.InvariantCultureIgnoreCase) _
                        And pstrDBName.IndexOf("global", StringComparison.InvariantCultureIgnoreCase) > 0 Then
                    ' Names starting with "x" that contain "global" gain a "cd" prefix; "xGlobal"
                    ' gives "cdxGlobal.mdb".
                    stRetVal = Path.Combine(DatabasePath, "cd" & pstrDBName & ".mdb")
                ElseIf String.Equals(pstrDBName, "Waren", StringComparison.InvariantCultureIgnoreCase) Then
                    'get jet-db path from mdb-firmen-table
                    Dim strSQL As String = "SELECT SLeist FROM FIRMA WHERE Recordnr=" & FirmenNr.ToString("000")
                    Dim strJetDbCon As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(DatabasePath, "Velvelor.mdb")
                    Dim retString As String = ""
                    Using CON As OleDbConnection = New OleDbConnection(strJetDbCon)
                        CON.Open()
                        Using cmd As OleDbCommand = New OleDbCommand(strSQL, CON)
                            retString = [CStr](cmd.ExecuteScalar)
                        End Using
                        CON.Close()
                    End Using

                    ' Takes the last three characters as the extension. Example:
                    ' "C:\Daten\cdLeist.007" gives "007", so the result is "C:\Daten\CDWaren.007"
                    ' before the drive swap.
                    Dim strExt As String = Right(retString, 3)
                    stRetVal = Path.Combine(Path.GetDirectoryName(retString), "CD" & pstrDBName & "." & strExt)

                    stRetVal = ChangeDriveForJETDB(stRetVal)
                Else
                    ' Any other name becomes "cd<name>.<FirmenNr>" in DatabasePath, e.g. "Kasse"
                    ' with FirmenNr 7 gives "cdKasse.007".
                    stRetVal = Path.Combine(DatabasePath, "cd" & pstrDBName & "." & FirmenNr.ToString("000"))
                End If
                ' Caching through InsertJETDBPath avoids repeating the FIRMA lookup on every call
                ' for the same name.
                InsertJETDBPath(pstrDBName, stRetVal)
            End If
        End If

        Return stRetVal
    End Function

    ''' <summary>
    ''' Table-Namen (Instanznamen) abrufen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrTableName">Table-Name (allgemein)</param>
    ''' <returns>Table-Name (Instanznamen)</returns>
    ''' <remarks></remarks>
    Public Function GetTableName(ByVal pstrDBName As String, ByVal pstrTableName As String) As String
        ' In SQL mode all logical databases of a company share one physical database, so the
        ' logical name becomes a table prefix: "Kunde" and "Adressen" give "Kunde_Adressen". Jet
        ' and Undefined keep the name unchanged.
        Dim sRetVal As String = pstrTableName
        If Me.DBType = EnumDBType.SQL Then
            sRetVal = pstrDBName & "_" & sRetVal
        End If
        Return sRetVal
    End Function

    ''' <summary>
    ''' JET-DB-Pfad festlegen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrJETDBPath">JET-DB-Pfad</param>
    ''' <remarks></remarks>
    Public Sub InsertJETDBPath(ByVal pstrDBName As String, ByVal pstrJETDBPath As String)
        'Connection in Dictionary löschen falls bereits vorhanden und anderer Path
        Dim strCachedPath As String = String.Empty
        ' Lets callers override or set a path. A cached connection is disposed only when an
        ' earlier path exists and differs, ignoring case, so the next GetDBCon opens the new file.
        ' The first insert or an unchanged path keeps the connection.
        If _JETDBPathsDict.TryGetValue(pstrDBName, strCachedPath) Then
            If Not String.Equals(strCachedPath, pstrJETDBPath, StringComparison.InvariantCultureIgnoreCase) Then
                'Clear cached Connection
                DisposeJETDBConnection(pstrDBName)
            End If
        End If
        _JETDBPathsDict(pstrDBName) = pstrJETDBPath
    End Sub

    ''' <summary>
    ''' Namen aller Tabellen in einer Datenbank abrufen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <returns>Namen aller Tabellen in einer Datenbank</returns>
    ''' <remarks></remarks>
    Public Function GetTableNamesOfDB(ByVal pstrDBName As String) As String()
        ' Returns an empty array without opening anything when the Jet file does not exist.
        Dim retValue() As String = {}
        Dim listReturn As List(Of String) = New List(Of String)
        Dim table As DataTable = Nothing

        If Me.DBType = EnumDBType.JET Then
            If Not System.IO.File.Exists(GetJETDBPath(pstrDBName)) Then
                Return retValue
            End If
            ' The Tables schema restrictions are catalog, schema, table name and table type.
            ' Setting only the type to "TABLE" keeps views and system tables out of the list.
            Dim tabFilter() As String = {Nothing, Nothing, Nothing, "TABLE"}
            ' Uses the cached Jet connection and leaves it open, like the query methods.
            Dim con As DbConnection = GetDBCon(pstrDBName)
            If con.State <> ConnectionState.Open Then
                con.Open()
            End If
            table = con.GetSchema("Tables", tabFilter)
        ElseIf Me.DBType = EnumDBType.SQL Then
            Using CON As SqlConnection = GetDBCon(pstrDBName)
                CON.Open()
                ' Lists every table of the shared company database. In SQL mode the names carry
                ' their logical-database prefix, and tables of other logical databases appear too.
                table = CON.GetSchema("Tables")
            End Using
        End If

        For Each Row As DataRow In table.Rows
            listReturn.Add([CStr](Row("TABLE_NAME")))
        Next
        retValue = listReturn.ToArray()

        Return retValue
    End Function

    ''' <summary>
    ''' Prüfen ob Table in Datenbank vorhanden ist
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrTableName">Table-Name</param>
    ''' <returns>True oder False</returns>
    ''' <remarks></remarks>
    Public Function GetTableExists(ByVal pstrDBName As String, ByVal pstrTableName As String) As Boolean
        ' Jet compares against the schema list ignoring case. SQL asks the server for the prefixed
        ' name, e.g. "Kunde_Adressen".
        Dim blnRetVal As Boolean = False

        If Me.DBType = EnumDBType.JET Then
            Dim tmpTableNames() As String = GetTableNamesOfDB(pstrDBName)
            Dim strTableName As String = tmpTableNames.FirstOrDefault(
                Function(str As String) String.Equals(str, pstrTableName, StringComparison.InvariantCultureIgnoreCase))
            blnRetVal = Not String.IsNullOrEmpty(strTableName)
        Else
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("TableName", GetTableName(pstrDBName, pstrTableName))

            ' OBJECT_ID returns NULL for an unknown name; [CInt] turns that into 0, which gives
            ' False.
            Dim objResult As Object = DBScalar(pstrDBName, "SELECT OBJECT_ID(@TableName)", dicParams)
            Dim intObjID As Integer = [CInt](objResult)
            blnRetVal = intObjID > 0
        End If

        Return blnRetVal
    End Function

    'https://stackoverflow.com/questions/8051459/sql-server-2008-does-not-like-when-parameters-have-milliseconds
    Private Sub RemoveMilliSecondsFromDateParams(ByVal pdicParams As Dictionary(Of String, Object))
        ' A Nothing dictionary is skipped. Date values are rebuilt with seconds precision and
        ' their Kind kept, so 12:30:45.678 becomes 12:30:45.000. Values of other types are left
        ' alone.
        If Not IsNothing(pdicParams) Then
            ' Looping over a snapshot allows the dictionary entries to be written inside the loop.
            For Each de In pdicParams.ToList
                If TypeOf de.Value Is Date Then
                    Dim tmpValue As DateTime = CDate(de.Value)
                    pdicParams(de.Key) = New DateTime(tmpValue.Year, tmpValue.Month, tmpValue.Day,
                                                       tmpValue.Hour, tmpValue.Minute, tmpValue.Second, tmpValue.Kind)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Namen aller Felder einer Tabelle abrufen
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrTableName">Table-Name</param>
    ''' <returns>Namen aller Felder einer Tabelle</returns>
    ''' <remarks></remarks>
    Public Function GetFieldNameOfTable(ByVal pstrDBName As String, ByVal pstrTableName As String) As String()
        Dim retValue() As String = {}
        Dim listReturn As List(Of String) = New List(Of String)
        Dim tmpColNum As Integer
        Dim tblSource As DataTable = Nothing
        Dim tblResult As DataTable = Nothing
        Dim strSQL As String

        ' "where 1=0" returns no rows but still exposes the column schema. The name gets the SQL
        ' prefix from GetTableName and is bracketed.
        strSQL = "SELECT * FROM [" & GetTableName(pstrDBName, pstrTableName) & "] where 1=0"

        ' A missing Jet file returns an empty array, so GetTableFieldExists then reports False.
        If Me.DBType = EnumDBType.JET Then
            If Not System.IO.File.Exists(GetJETDBPath(pstrDBName)) Then
                Return retValue
            End If

            ' A fresh connection is used here instead of the cached one, and it is closed when the
            ' schema has been read.
            Using CON As OleDbConnection = New OleDbConnection(GetDBConString(pstrDBName))
                If CON.State <> ConnectionState.Open Then
                    CON.Open()
                End If

                Using cmd As OleDbCommand = New OleDbCommand(strSQL, CON)
                    ' KeyInfo makes the provider add key and base-column details to the schema
                    ' table that GetSchemaTable returns.
                    Using myReader = cmd.ExecuteReader(CommandBehavior.KeyInfo)
                        tblResult = myReader.GetSchemaTable()
                    End Using
                    CON.Close()
                End Using
            End Using
        ElseIf Me.DBType = EnumDBType.SQL Then
            Using CON As SqlConnection = New SqlConnection(GetDBConString(pstrDBName))
                CON.Open()
                Using cmd As SqlCommand = New SqlCommand(strSQL, CON)
                    Using myReader = cmd.ExecuteReader(CommandBehavior.KeyInfo)
                        tblResult = myReader.GetSchemaTable()
                    End Using
                End Using
                CON.Close()
            End Using
        End If

        tmpColNum = tblResult.Columns.Count

        For Each Row As DataRow In tblResult.Rows
            Dim strTemp As String
            strTemp = Row("ColumnName").ToString()
            ' Names are upper-cased, so callers comparing with these names must ignore case or
            ' upper-case their own values.
            listReturn.Add(strTemp.ToUpper())
        Next

        retValue = listReturn.ToArray()

        Return retValue
    End Function

    ''' <summary>
    ''' Prüfen ob Field in Table existiert
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrTableName">Table-Name</param>
    ''' <param name="pstrFieldName">Field-Name</param>
    ''' <returns>True oder False</returns>
    ''' <remarks></remarks>
    Public Function GetTableFieldExists(ByVal pstrDBName As String, ByVal pstrTableName As String, ByVal pstrFieldName As String) As Boolean
        Dim blnRetVal As Boolean = False

        Dim tmpFieldNames As List(Of String) = GetFieldNameOfTable(pstrDBName, pstrTableName).ToList()
        ' The comparison ignores case, so the upper-casing in GetFieldNameOfTable does not affect
        ' the result.
        Dim strFieldName As String = tmpFieldNames.FirstOrDefault(
            Function(str As String) String.Equals(str, pstrFieldName, StringComparison.InvariantCultureIgnoreCase))
        If Not String.IsNullOrEmpty(strFieldName) Then
            blnRetVal = True
        End If

        Return blnRetVal
    End Function

    ''' <summary>
    ''' Hinzufügen von Feldern in einer Tabelle
    ''' </summary>
    ''' <param name="pstrDBName">Datenbank-Name</param>
    ''' <param name="pstrTableName">Table-Name</param>
    ''' <remarks></remarks>
    Public Sub AddFieldsInTable(ByVal pstrDBName As String, ByVal pstrTableName As String, ByVal pFields As Dictionary(Of String, String))
        ' Runs one ALTER TABLE per dictionary entry; the key is the column name and the value is
        ' its type text. Example: {"Bemerkung", "TEXT(50)"} in SQL mode gives "ALTER TABLE
        ' [Kunde_Adressen] ADD Bemerkung TEXT(50)". Statements run one by one without a
        ' transaction, so if one fails, the columns added before it remain.
        Dim tblResult As DataTable = Nothing
        If Me.DBType = EnumDBType.JET Then
            ' For Jet the method returns quietly when the database file does not exist.
            If Not System.IO.File.Exists(GetJETDBPath(pstrDBName)) Then
                Exit Sub
            End If

            Using CON As OleDbConnection = New OleDbConnection(GetDBConString(pstrDBName))
                CON.Open()
                For Each pField As KeyValuePair(Of String, String) In pFields
                    Dim strSQL As String = "ALTER TABLE [" & GetTableName(pstrDBName, pstrTableName) & "] ADD " & pField.Key & " " & pField.Value
                    Using cmd As OleDbCommand = New OleDbCommand(strSQL, CON)
                        cmd.CommandType = CommandType.Text
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                CON.Close()
            End Using
        ElseIf Me.DBType = EnumDBType.SQL Then
            Using CON As SqlConnection = New SqlConnection(GetDBConString(pstrDBName))
                CON.Open()
                For Each pField As KeyValuePair(Of String, String) In pFields
                    Dim strSQL As String = "ALTER TABLE [" & GetTableName(pstrDBName, pstrTableName) & "] ADD " & pField.Key & " " & pField.Value
                    Using cmd As SqlCommand = New SqlCommand(strSQL, CON)
                        cmd.CommandType = CommandType.Text
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                CON.Close()
            End Using
        End If
    End Sub


#Region " Properties"

    ''' <summary>
    ''' When non-empty, this is used verbatim for every database name and both providers, and the
    ''' derived Jet paths and SQL names are ignored for connecting.
    ''' </summary>
    Private _ConnectionString As String
    ''' <summary>
    ''' ConnectionString
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Folder of the Jet files and of the main .mdb read by GetJETDBPath. Its drive letter also
    ''' replaces the drive in paths read from FIRMA.
    ''' </summary>
    Private _DatabasePath As String
    ''' <summary>
    ''' Zugriffspfad Datenbank
    ''' </summary>
    Public Property DatabasePath() As String
        Get
            Return _DatabasePath
        End Get
        Set(ByVal value As String)
            _DatabasePath = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the branch taken by every query and schema method. Changing it does not clear the
    ''' caches; Clear does.
    ''' </summary>
    Private _DBType As EnumDBType = EnumDBType.Undefined
    ''' <summary>
    ''' Datenbank-Typ
    ''' </summary>
    Public Property DBType() As EnumDBType
        Get
            Return _DBType
        End Get
        Set(ByVal value As EnumDBType)
            _DBType = value
        End Set
    End Property
    ''' <summary>
    ''' One connection per logical database name, owned by this instance; Clear, Copy,
    ''' DisposeAllJETDBConnections and path changes dispose them.
    ''' </summary>
    Private _JETDBConDict As Dictionary(Of String, OleDbConnection)

    ''' <summary>
    ''' Logical database name mapped to its resolved file path, with case-insensitive keys; filled
    ''' by GetJETDBPath and InsertJETDBPath.
    ''' </summary>
    Private _JETDBPathsDict As Dictionary(Of String, String)
    ''' <summary>
    ''' Company number: a three-digit suffix in SQL database names, in Jet file extensions, and in
    ''' the FIRMA record lookup.
    ''' </summary>
    Private _FirmenNr As Integer
    ''' <summary>
    ''' Firmennummer für DB-Zugriff
    ''' </summary>
    Public Property FirmenNr() As Integer
        Get
            Return _FirmenNr
        End Get
        Set(ByVal value As Integer)
            _FirmenNr = value
        End Set
    End Property
    Private _Password As String
    ''' <summary>
    ''' Passwort für DB-Zugriff
    ''' </summary>
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property
    Private _Server As String
    ''' <summary>
    ''' SQL-Server
    ''' </summary>
    Public Property Server() As String
        Get
            Return _Server
        End Get
        Set(ByVal value As String)
            _Server = value
        End Set
    End Property

    ''' <summary>
    ''' Written into the derived SQL connection string only; a non-empty ConnectionString property
    ''' bypasses it.
    ''' </summary>
    Private _SQLConnectTimeout_sec As Integer
    ''' <summary>
    ''' SQL-Connect-Timeout in Sekunden
    ''' </summary>
    Public Property SQLConnectTimeout_sec() As Integer
        Get
            Return _SQLConnectTimeout_sec
        End Get
        Set(ByVal value As Integer)
            _SQLConnectTimeout_sec = value
        End Set
    End Property
    Private _User As String
    ''' <summary>
    ''' User für DB-Zugriff
    ''' </summary>
    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal value As String)
            _User = value
        End Set
    End Property
    ''' <summary>
    ''' The aliases share the underlying values, so a DBType set to SQLServer or MSSQL compares
    ''' equal to SQL, and Access compares equal to JET, in every check here.
    ''' </summary>
    Public Enum EnumDBType
        Undefined
        SQL
        JET
        ' The same two providers under the names that 045's data layer uses.
        SQLServer = SQL
        MSSQL = SQL
        Access = JET
    End Enum
#End Region
End Class
End Namespace
