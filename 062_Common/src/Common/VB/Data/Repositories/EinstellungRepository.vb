' Reads and writes rows of the Einstellungen settings table through a DataAccess object, for one
' database name per repository instance. Insert, select and update SQL is built from the
' DBColumnMapping property-to-column map, limited to the properties in PropertiesFilter when that
' collection is non-empty. The built SQL is cached and rebuilt after the filter changes. Select
' results come back through column aliases that CreateEntityFromDataReader maps onto Einstellung
' entities. On top of this sit a layered settings lookup, an insert-or-update save, and a
' transactional copy of one user's settings between two repositories. Failures are reported
' through a ByRef error-message string, not thrown.
Imports System.Collections.ObjectModel
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions


Namespace Common.VB.Data.Repositories

    Public Class EinstellungRepository

        Private Shared _ComputerUser As String = ""

        ''' <summary>
        ''' Supplies the GeändertWer stamp on saves and the UserID for machine-bound settings in
        ''' EinstellungLaden. For example, machine PC01 and user anna give "PC01\anna".
        ''' </summary>
        Private Shared ReadOnly Property ComputerUser As String
            Get
                If String.IsNullOrEmpty(_ComputerUser) Then _ComputerUser = Environment.MachineName & "\" & Environment.UserName
                Return _ComputerUser
            End Get
        End Property

        ''' <summary>
        ''' Built lazily by DBColumnMapping and shared by all instances.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Private _DA As DataAccess

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Maps entity property names (keys) to table column names (values). The SQL builders use
        ''' keys as parameter names and alias suffixes, and values as bracketed column names. Every
        ''' pair is currently identical. The insertion order of the entries sets the column order in
        ''' the generated SQL.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("Einstellung", "Einstellung")
                        .Add("Wert", "Wert")
                        .Add("UserID", "UserID")
                        .Add("GeändertWer", "GeändertWer")
                        .Add("GeändertWann", "GeändertWann")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Private _DBName As String = ""

        Public ReadOnly Property DBName As String
            Get
                Return _DBName
            End Get
        End Property

        ''' <summary>
        ''' Property names that restrict which columns the generated SQL and the parameter
        ''' dictionaries use. Empty means all mapped columns.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        ''' <summary>
        ''' Cache for the insert statement. An empty string means it has not been built yet or was
        ''' reset after a filter change.
        ''' </summary>
        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sqlSb As New StringBuilder
                    Dim dictMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        ' A filter entry that names no mapped property is ignored, because only
                        ' the keys of DBColumnMapping are iterated.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dictMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dictMapping.Remove("RecordNr")
                    Dim lisColumns = dictMapping.Values.ToList
                    Dim lisProperties = dictMapping.Keys.ToList
                    ' DA.GetTableName turns the database name and the table name into the table
                    ' reference used in the SQL.
                    sqlSb.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sqlSb.Append(" ([" & String.Join("], [", lisColumns) & "])")
                    sqlSb.Append(" values (@" & String.Join(", @", lisProperties) & ")")
                    _SQLInsertString = sqlSb.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""

        ''' <summary>
        ''' Each column is aliased as TableAlias plus the property name, so
        ''' CreateEntityFromDataReader can find it by that alias. With alias KundeEinste, Wert
        ''' becomes "KundeEinste.[Wert] as [KundeEinsteWert]". The table itself is aliased too, so
        ''' WHERE clauses from the Get methods can qualify columns with TableAlias.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sqlSb As New StringBuilder
                    Dim dictMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dictMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    sqlSb.Append("select ")
                    For Each kvp In dictMapping
                        sqlSb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Removes the ", " left after the last column in the loop.
                    sqlSb.Remove(sqlSb.Length - 2, 2)
                    sqlSb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = sqlSb.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sqlSb As New StringBuilder
                    Dim dictMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dictMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dictMapping.Remove("RecordNr")
                    sqlSb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp In dictMapping
                        sqlSb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    sqlSb.Remove(sqlSb.Length - 2, 2)
                    _SQLUpdateString = sqlSb.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' The first six characters of the database name followed by the first six of the table
        ''' name. VB Left returns the whole string when it is shorter. DBName "Kunde" gives "Kunde"
        ''' &amp; "Einste" = "KundeEinste". It prefixes the select aliases and the column references
        ''' in every WHERE clause.
        ''' </summary>
        Friend ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Einstellungen"
            End Get
        End Property

        ''' <summary>
        ''' When the PropertiesFilter changes the SQL-Strings have to be re-evaluated
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            ' Clearing all three caches makes the next access of each SQL property rebuild it with
            ' the new filter.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(ByVal pDA As DataAccess, pstrDBName As String)
            _DA = pDA
            _DBName = pstrDBName
            ' Ties changes to PropertiesFilter to the cache reset. The filter collection is
            ' created with the instance, so each repository has its own subscription.
            RemoveHandler _PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler _PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Hilfsfunktion, um aus dem Data Reader das Entity-Objekt zu erstellen
        ''' (Ausgelagert, damit es einheitlich in allen GetList... und GetBy... - Funktionen verwendet werden kann)
        ''' Erwartet, dass die Spalten die Aliase haben, wie sie im SQLSelectString festgelegt werden.
        ''' So kann sicher gestellt werden, dass die Spalten aus der richten Tabelle kommen...
        ''' </summary>
        ''' <param name="pDataReader"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Einstellung
            ''Alle Spaltennamen aus dem DataReader holen
            ''so wird sichergestellt, dass nur Spalten gelesen werden, die im Reader vorkommen
            Dim lisColums = (From i As Integer In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(i)).ToList
            ' The reader's column names are looked up by TableAlias plus property name. A property
            ' whose aliased column is absent, for example because PropertiesFilter narrowed the
            ' select, keeps the entity's default value. Values go through the DataAccess
            ' conversion helpers rather than direct casts.
            Dim objEinstellung As New Entities.Einstellung
            With objEinstellung
                Dim idxCol As Integer
                idxCol = lisColums.IndexOf(TableAlias & "RecordNr")
                If idxCol >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(idxCol))
                idxCol = lisColums.IndexOf(TableAlias & "Einstellung")
                If idxCol >= 0 Then .Einstellung = DataAccess.CStr(pDataReader(idxCol))
                idxCol = lisColums.IndexOf(TableAlias & "Wert")
                If idxCol >= 0 Then .Wert = DataAccess.CStr(pDataReader(idxCol))
                idxCol = lisColums.IndexOf(TableAlias & "UserID")
                If idxCol >= 0 Then .UserID = DataAccess.CStr(pDataReader(idxCol))
                idxCol = lisColums.IndexOf(TableAlias & "GeändertWer")
                If idxCol >= 0 Then .GeändertWer = DataAccess.CStr(pDataReader(idxCol))
                idxCol = lisColums.IndexOf(TableAlias & "GeändertWann")
                If idxCol >= 0 Then .GeändertWann = DataAccess.CDate(pDataReader(idxCol))

            End With

            Return objEinstellung
        End Function

        ''' <summary>
        ''' Parameter-Dictionary für Inserts/Updates erstellen
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.Einstellung) As Dictionary(Of String, Object)
            ' Adds only the filtered properties, under the same names as the SQL parameters.
            ' RecordNr is included here, but Insert and Update remove it and handle it separately.
            Dim dictParams As New Dictionary(Of String, Object)
            With dictParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Einstellung") Then .Add("Einstellung", pEntity.Einstellung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Wert") Then .Add("Wert", pEntity.Wert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UserID") Then .Add("UserID", pEntity.UserID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then .Add("GeändertWer", pEntity.GeändertWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then .Add("GeändertWann", pEntity.GeändertWann)
            End With
            Return dictParams
        End Function

        ''' <summary>
        ''' löscht anhand der RecordNr die Einstellung aus der Einstellungstabelle
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        Public Sub Delete(pintRecordNr As Integer,
            ByRef prefstrErrMsg As String)
            ' The message is cleared first, so an empty string after the call means the delete
            ' raised no exception.
            prefstrErrMsg = ""
            Try
                ' The table is not aliased here, so the column is referenced plainly as
                ' [RecordNr].
                Dim strSql As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dict As New Dictionary(Of String, Object)
                dict.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSql, dict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Liefert den passenden Eintrag für die gewünschte Einstellung
        ''' </summary>
        ''' <param name="preflisEinstellungen"></param>
        ''' <param name="pstrEinstellung"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function EinstellungLaden(ByRef preflisEinstellungen As List(Of Entities.Einstellung),
                                            ByVal pstrEinstellung As String,
                                            ByVal pintBenuzterNr As Integer,
                                            ByRef prefstrErrMsg As String) As Entities.Einstellung

            Try


                ' The ByRef list acts as a caller-held cache. It is filled from the database only
                ' when it is Nothing. Later calls with the same list only search it in memory, so
                ' changes made in the database after loading are not seen.
                If IsNothing(preflisEinstellungen) Then
                    ''Einstellungen für aktuell angemedeten User aus Datenbank laden:
                    Dim lisEinstellungen As New List(Of Entities.Einstellung)
                    ''Globale Einstellungen:
                    lisEinstellungen.AddRange(GetListByUserID(pintBenuzterNr.ToString, prefstrErrMsg))
                    ' If any of the three loads fails, the method returns Nothing and leaves the
                    ' caller's list unassigned, so the next call tries the load again.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                    ''Rechnerabhängige Einstellungen:
                    lisEinstellungen.AddRange(GetListByUserID(ComputerUser, prefstrErrMsg))
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                    ''Allgemeine, nicht benutzerabhängige Einstellungen:
                    lisEinstellungen.AddRange(GetListByUserID(String.Empty, prefstrErrMsg))
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

                    preflisEinstellungen = lisEinstellungen
                End If

                Return preflisEinstellungen.FirstOrDefault(Function(e) String.Equals(e.Einstellung, pstrEinstellung))
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Speichern eines Einstellungswertes
        ''' </summary>
        ''' <param name="pstrEinstellung"></param>
        ''' <param name="pstrWert"></param>
        ''' <param name="prefstrErrMsg"></param>
        Public Sub EinstellungSpeichern(pstrEinstellung As String,
                                        pstrWert As String,
                                        ByVal pstrUserID As String,
                                        ByRef prefstrErrMsg As String)

            ' The lookup runs with the exact user ID given. An empty ID also matches rows whose
            ' UserID is NULL.
            Dim objEineinstellung As Entities.Einstellung = GetByEinstellungUserID(pstrEinstellung, pstrUserID, prefstrErrMsg)
            ' A failed lookup stops the save, so no duplicate row is inserted on a transient read
            ' error.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

            If Not IsNothing(objEineinstellung) Then
                With objEineinstellung
                    ' The row is written only when the value really changes. Nothing and "" count
                    ' as different here. Unchanged values keep their old GeändertWann, which
                    ' TransferUserSettings uses to compare ages.
                    If Not String.Equals(.Wert, pstrWert) Then
                        .GeändertWann = Date.Now
                        .Wert = pstrWert
                        .GeändertWer = ComputerUser
                        ' Update's own error message is passed back through prefstrErrMsg.
                        Update(objEineinstellung, prefstrErrMsg)
                    End If
                End With
            Else
                ' No existing row: a new one is inserted, with RecordNr left for the database to
                ' assign.
                objEineinstellung = New Entities.Einstellung
                objEineinstellung.Einstellung = pstrEinstellung
                objEineinstellung.UserID = pstrUserID
                objEineinstellung.Wert = pstrWert
                objEineinstellung.GeändertWer = ComputerUser
                objEineinstellung.GeändertWann = Date.Now
                Insert(objEineinstellung, prefstrErrMsg)
            End If
        End Sub

        ''' <summary>
        ''' Liefert anhand der Einstellung und der Benutzer-ID die entsprechende Einstellung
        ''' anhand der Einstellung und der Benutzer-ID
        ''' </summary>
        ''' <param name="pstrEinstellung"></param>
        ''' <param name="pstrUserID"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetByEinstellungUserID(pstrEinstellung As String, pstrUserID As String, ByRef prefstrErrMsg As String) As Entities.Einstellung
            Dim objResult As Entities.Einstellung = Nothing
            prefstrErrMsg = ""
            Try

                ' The name must match exactly. An empty name also matches NULL.
                Dim strWhere = "where (" & TableAlias & ".[Einstellung] = @Einstellung" &
                                           If(String.IsNullOrEmpty(pstrEinstellung), " or " & TableAlias & ".[Einstellung] is null)", ")")
                ' Combined with AND, so both the name and the user must match. An empty UserID
                ' selects only rows with an empty or NULL UserID, not all users.
                strWhere &= " and (" & TableAlias & ".[UserID] = @UserID" &
                                           If(String.IsNullOrEmpty(pstrUserID), " or " & TableAlias & ".[UserID] is null)", ")")

                Dim dictParams As New Dictionary(Of String, Object)
                dictParams.Add("Einstellung", pstrEinstellung)
                dictParams.Add("UserID", pstrUserID)
                ' Errors from GetList land in prefstrErrMsg, and GetList then returns an empty
                ' list, so the Count check below is safe.
                Dim lisResult = GetList(strWhere, dictParams, prefstrErrMsg)
                ' When several rows match, only the first in the database's return order is used.
                If lisResult.Count > 0 Then
                    ''Es darf nur einen Eintrag geben:
                    objResult = lisResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objResult
        End Function

        ''' <summary>
        ''' liefert die Einstellung anhand der RecordNr aus der Einstellungstabelle
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetByRecordNr(pintRecordNr As Integer,
                                                    ByRef prefstrErrMsg As String) As Entities.Einstellung
            Dim objEinstellung As Entities.Einstellung = Nothing
            prefstrErrMsg = ""
            Try

                ' RecordNr is the key, so at most one row is expected.
                Dim strWhere = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dictParams As New Dictionary(Of String, Object)
                dictParams.Add("RecordNr", pintRecordNr)
                Dim lisResult = GetList(strWhere, dictParams, prefstrErrMsg)
                If lisResult.Count > 0 Then
                    objEinstellung = lisResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objEinstellung
        End Function

        ''' <summary>
        ''' Liefert die passenden Einstellungen
        ''' </summary>
        ''' <param name="pstrAddSQL"></param>
        ''' <param name="pdicParams"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Private Function GetList(pstrAddSQL As String,
            pdicParams As Dictionary(Of String, Object),
            ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            Dim lisResult As New List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                ' pstrAddSQL is appended after the aliased FROM clause, so WHERE clauses must use
                ' TableAlias-qualified columns.
                Dim strSql As String = SQLSelectString & " " & pstrAddSQL
                ' DBSelect calls CreateEntityFromDataReader per row. Its result is cast to a
                ' List(Of Object), and OfType keeps only Einstellung items.
                Dim lis = CType(DA.DBSelect(DBName, strSql, pdicParams, AddressOf CreateEntityFromDataReader, Nothing), List(Of Object)).OfType(Of Entities.Einstellung).ToList
                lisResult = lis
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lisResult
        End Function

        ''' <summary>
        ''' With no WHERE clause and no parameters this returns every row of the table.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Liefert alle Daten aus Einstellungen anhand der Einstellung
        ''' </summary>
        ''' <param name="pstrEinstellung"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetListByEinstellung(pstrEinstellung As String,
                                   ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                ' LIKE lets callers pass % and _ wildcards in pstrEinstellung. Without wildcards
                ' the match is exact. An empty name also matches NULL names.
                Dim strWhere = "where (" & TableAlias & ".[Einstellung] like @Einstellung" &
                               If(String.IsNullOrEmpty(pstrEinstellung), " or " & TableAlias & ".[Einstellung] is null)", ")")
                Dim dictParams As New Dictionary(Of String, Object)
                dictParams.Add("Einstellung", pstrEinstellung)
                Return GetList(strWhere, dictParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Einstellung)
            End Try
        End Function

        ''' <summary>
        ''' Liefert alle Daten aus Einstellungen anhand der UserID
        '''   Bei gefüllter UserID: Alle Daten mit entsprechender UserID
        '''   Bei leeren Parametern: Alle Einstellungen, die nicht an einen Benutzer gebunden sind
        ''' </summary>
        ''' <param name="pstrUserID"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetListByUserID(pstrUserID As String,
                                   ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                Dim strWhere = "where (" & TableAlias & ".[UserID] = @UserID" &
                               If(String.IsNullOrEmpty(pstrUserID), " or " & TableAlias & ".[UserID] is null)", ")")
                Dim dictParams As New Dictionary(Of String, Object)
                dictParams.Add("UserID", pstrUserID)
                Return GetList(strWhere, dictParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Einstellung)
            End Try
        End Function

        ''' <summary>
        ''' Liefert alle Daten aus Einstellungen anhand der UserID und des Storage-Keys
        ''' </summary>
        ''' <param name="pstrUserID"></param>
        ''' <param name="pstrStorageKey"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        Public Function GetListByUserIDStorageKey(pstrUserID As String, pstrStorageKey As String,
                                   ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                ' The same UserID rule as GetListByUserID. The storage key then narrows the match
                ' by name prefix.
                Dim strWhere = "where (" & TableAlias & ".[UserID] = @UserID" &
                                           If(String.IsNullOrEmpty(pstrUserID), " or " & TableAlias & ".[UserID] is null)", ")")
                strWhere &= " and (" & TableAlias & ".[Einstellung] like @StorageKey" &
                                           If(String.IsNullOrEmpty(pstrStorageKey), " or " & TableAlias & ".[Einstellung] is null)", ")")
                Dim dictParams As New Dictionary(Of String, Object)
                dictParams.Add("UserID", pstrUserID)
                ' In LIKE, "_" matches any one character and "%" any run. So key "Grid" matches
                ' "Grid_Width", and also "GridX" or "Grid1", but not "Grid" alone. An empty key
                ' gives "_%", which matches any non-empty name, and NULL names match through the
                ' added OR.
                dictParams.Add("StorageKey", pstrStorageKey & "_%")
                Return GetList(strWhere, dictParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Einstellung)
            End Try
        End Function

        ''' <summary>
        ''' Prüfen, ob Einstellungen für einen User vorhanden sind
        ''' </summary>
        ''' <param name="pstrUserID"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <param name="pstrStorageKey"></param>
        ''' <returns></returns>
        Public Function GetUserSettingsExist(pstrUserID As String,
                                   ByRef prefstrErrMsg As String,
                                   Optional pstrStorageKey As String = "") As Boolean
            prefstrErrMsg = ""
            Try
                Dim dict As New Dictionary(Of String, Object)
                ' This count runs against the unaliased table, so columns are referenced without
                ' TableAlias.
                Dim strSql = "select count(RecordNr) from " & DA.GetTableName(DBName, TableName) &
                    " where ([UserID] = @UserID" & If(String.IsNullOrEmpty(pstrUserID), " or [UserID] is null)", ")")
                dict.Add("UserID", pstrUserID)
                ' The prefix filter is added only for a non-empty key. An empty key counts every
                ' setting of the user.
                If Not String.IsNullOrEmpty(pstrStorageKey) Then
                    strSql &= " And [Einstellung] like @StorageKey"
                    dict.Add("StorageKey", pstrStorageKey & "_%")
                End If
                ' True when at least one matching row exists. On an exception it returns False and
                ' sets the message, so callers must check prefstrErrMsg to tell "none" from
                ' "failed".
                Dim intCount = DataAccess.CInt(DA.DBScalar(DBName, strSql, dict))
                Return intCount > 0
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return False
            End Try

        End Function

        Public Sub Insert(pEntity As Entities.Einstellung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSql As String = SQLInsertString
                Dim dict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The insert SQL has no @RecordNr, so the parameter is removed to match the
                ' statement.
                dict.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSql, dict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Überträgt die Einstellungen eines Benutzers zu einem anderen Benutzer:
        ''' Vorher werden die Einstellungen des Ziel-Beuzters gelöscht
        ''' </summary>
        ''' <param name="pstrSourceUserID">UserID des QuellBenutzers</param>
        ''' <param name="pstrDestUserID">UserID des ZielBenutzers</param>
        ''' <param name="pstrGeändertWer">Geändert Wer für den neuen Datensatz in der Ziel-DB (optional - ist nur für die Info relevant)</param>
        ''' <param name="prefstrErrMsg">return: Fehlermeldung beim Aufrufer anzeigen</param>
        ''' <param name="pstrStorageKey">Storage-Key - nur Einstellungen mit diesem Key übertragen</param>
        ''' <param name="pbolTransferOnlyIfNewer">Nur übertragen, wenn die Einstellungen des Quell-Users neuer sind als die des Ziel-Users</param>
        Public Shared Sub TransferUserSettings(pstrSourceUserID As String, pstrDestUserID As String, pstrGeändertWer As String,
                                     ByRef prefstrErrMsg As String, pstrStorageKey As String, pbolTransferOnlyIfNewer As Boolean,
                                     pSourceRepo As EinstellungRepository, pDestRepo As EinstellungRepository)
            ' Source and destination may be different repositories, for example on different
            ' databases. Both are passed in, which is why the method is Shared.
            prefstrErrMsg = ""
            Try
                ''Einstellungen des Source-Users holen:
                Dim lisSourceEinstellungen As List(Of Entities.Einstellung)
                If Not String.IsNullOrEmpty(pstrStorageKey) Then
                    lisSourceEinstellungen = pSourceRepo.GetListByUserIDStorageKey(pstrSourceUserID, pstrStorageKey, prefstrErrMsg)
                Else
                    lisSourceEinstellungen = pSourceRepo.GetListByUserID(pstrSourceUserID, prefstrErrMsg)
                End If
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

                ''Wann wurden die Einstellungen im Quell-Modul zuletzt geändert?
                Dim dtmLastSource As Date? = (From e In lisSourceEinstellungen.DefaultIfEmpty(New Entities.Einstellung) Select e.GeändertWann).Max
                ' Only the "only if newer" mode needs a source date. Without it, an empty source
                ' still clears the destination below.
                If pbolTransferOnlyIfNewer AndAlso Not dtmLastSource.HasValue Then Exit Sub   ''es gibt keine Einstellungen, die übertragen werden können...

                Dim lisDestEinstellungen As List(Of Entities.Einstellung)
                ''Einstellungen des Dest-Users holen:
                If Not String.IsNullOrEmpty(pstrStorageKey) Then
                    lisDestEinstellungen = pDestRepo.GetListByUserIDStorageKey(pstrDestUserID, pstrStorageKey, prefstrErrMsg)
                Else
                    lisDestEinstellungen = pDestRepo.GetListByUserID(pstrDestUserID, prefstrErrMsg)
                End If
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

                ''Wann wurden die Einstellungen im Ziel-Modul zuletzt geändert?
                Dim dtmLastDest As Date? = (From e In lisDestEinstellungen.DefaultIfEmpty(New Entities.Einstellung) Select e.GeändertWann).Max
                ' The lifted comparison gives Nothing when either date is missing, and
                ' GetValueOrDefault turns that into False, so the method stops. For example,
                ' destination 10:00 and source 09:00 stop the transfer. A source at 11:00
                ' proceeds.
                If pbolTransferOnlyIfNewer AndAlso dtmLastDest.HasValue AndAlso Not (dtmLastDest < dtmLastSource).GetValueOrDefault Then Exit Sub   ''Die Einstellungen der Destination sind nicht älter als die Einstellungen der Quelle

                ' Deletes and inserts share one scope. Complete is called only after every step
                ' succeeds. Each Exit Sub below leaves the Using block without calling Complete.
                Using ts As ITransactionScope = TransactionScopeFactory.CreateScope
                    ''Einstellungen der Ziel-Datenbank löschen:
                    For Each destEinst In lisDestEinstellungen
                        ' All current destination rows in the selection are removed before
                        ' copying, so the destination ends up with exactly the source's rows.
                        pDestRepo.Delete(destEinst.RecordNr, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                    Next

                    ''Einstellungen des Quell-Datenbank kopieren in die Destination:
                    Dim dateGeändertWann = Date.Now
                    For Each sourceEinstellung In lisSourceEinstellungen
                        With sourceEinstellung
                            ' The source entities are changed in place. The caller's list items
                            ' end up holding the destination user, the stamps, and RecordNr 0.
                            ' RecordNr is not sent on insert anyway, since Insert removes it.
                            .RecordNr = 0
                            .UserID = pstrDestUserID           ''!!!
                            .GeändertWer = pstrGeändertWer     ''!!!
                            .GeändertWann = dateGeändertWann   ''!!!
                        End With
                        pDestRepo.Insert(sourceEinstellung, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                    Next

                    ts.Complete()
                End Using
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As Entities.Einstellung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' RecordNr is the only WHERE condition, so the entity must carry the key of an
                ' existing row. With key 0 or an unknown key, no row changes and no error is
                ' raised.
                Dim strSql As String = SQLUpdateString & " where [RecordNr] = @RecordNr"
                Dim dict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Removed and re-added below, so @RecordNr is always supplied, even when
                ' PropertiesFilter excludes it. The WHERE clause needs it.
                dict.Remove("RecordNr")
                Dim dictParams As New Dictionary(Of String, Object)
                dict.ToList.ForEach(Sub(kvp) dictParams.Add(kvp.Key, kvp.Value))
                dictParams.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSql, dictParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
