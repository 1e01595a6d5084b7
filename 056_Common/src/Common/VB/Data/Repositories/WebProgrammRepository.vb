' Maps WebProgramm entities to the Programme table through a DataAccess instance set to SQL,
' offering reads by key or customer plus insert, update and delete. Insert, select and update SQL
' text is built lazily from the shared column mapping, narrowed by PropertiesFilter, and cached in
' three fields; any change to the filter clears those caches so the next access rebuilds them.
' Reads go through the private GetList, which appends a caller-built where clause to the cached
' select and turns rows into entities with CreateEntityFromDataReader, matching aliased column
' names. Write parameters come from CreateParamsDictFromEntity, which honours the same filter.
' Public methods report failures through a ByRef message string instead of throwing.
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Transactions
Imports System.Windows
Imports Common.VB.Data.Entities
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories

    Public Class WebProgrammRepository

        ' --- Attributes ---
        Private _DA As DataAccess
        ''' <summary>
        ''' Shared across all instances and created on first access. Keys are entity property and
        ''' parameter names, values are database column names; here each pair is identical, so the
        ''' two only differ if a mapping is changed.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' An empty filter means every mapped column is used. Otherwise only listed property names
        ''' go into the select, insert and update text and the parameter dictionary, and names not
        ''' in the mapping are ignored.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        ''' <summary>
        ''' The three SQL caches use the empty string to mean "rebuild on next access", which the
        ''' filter's change handler relies on.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""

        ' --- Properties ---

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)

                    With _DBColumnMapping
                        .Add("ID_Programm", "ID_Programm")
                        .Add("KundeGUID", "KundeGUID")
                        .Add("ProgrammName", "ProgrammName")
                        .Add("Version", "Version")
                        .Add("ModulNr", "ModulNr")
                        .Add("GeändertAm", "GeändertAm")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' The column list uses the mapping values and the parameter names use the keys.
                ' Example: a filter of {"Version","ID_Programm"} leaves only Version after the
                ' primary key is removed, giving "insert into Programme ([Version]) values
                ' (@Version)".
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSB As New Text.StringBuilder
                    ' evaluate columns to be included in insert
                    Dim strDictDBColsForInsert As New Dictionary(Of String, String)
                    For Each mapping In DBColumnMapping
                        ' Iterating DBColumnMapping rather than the filter keeps column order
                        ' fixed by the mapping, whatever order the filter lists names in.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(mapping.Key) Then
                            strDictDBColsForInsert.Add(mapping.Key, mapping.Value)
                        End If
                    Next
                    ' remove PK column from insert statement
                    strDictDBColsForInsert.Remove("ID_Programm")
                    Dim strListPropsForInsert As List(Of String) = strDictDBColsForInsert.Values().ToList()
                    Dim strListDBColsForInsert As List(Of String) = strDictDBColsForInsert.Keys().ToList()
                    strSB.Append("insert into " & TableName)
                    strSB.Append(" ([" & String.Join("], [", strListPropsForInsert) & "])")
                    strSB.Append(" values (@" & String.Join(", @", strListDBColsForInsert) & ")")
                    _SQLInsertString = strSB.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                ' Each column is aliased as TableAlias plus the key, e.g. "WebProgramme.[Version]
                ' as [WebProgrammeVersion]"; CreateEntityFromDataReader looks for exactly these
                ' prefixed names, so the two must change together.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSB As New Text.StringBuilder
                    ' evaluate columns to be included in select
                    Dim strDictDBColsForSelect As New Dictionary(Of String, String)
                    For Each mapping In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(mapping.Key) Then
                            strDictDBColsForSelect.Add(mapping.Key, mapping.Value)
                        End If
                    Next
                    strSB.Append("select ")
                    For Each mapping In strDictDBColsForSelect
                        strSB.Append(TableAlias & ".[" & mapping.Value & "] as " & "[" & TableAlias & mapping.Key & "], ")
                    Next
                    ' remove trailing comma from select list
                    strSB.Remove(strSB.Length - 2, 2)
                    strSB.Append(" from " & TableName & " as " & TableAlias)

                    _SQLSelectString = strSB.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Produces "update Programme set [KundeGUID]=@KundeGUID, ..." with no where
                ' clause; Update appends the key condition. The parameter names here must match
                ' the keys produced by CreateParamsDictFromEntity.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSB As New Text.StringBuilder
                    ' evaluate columns to be included in update
                    Dim strDictDBColsForUpdate As New Dictionary(Of String, String)
                    For Each mapping In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(mapping.Key) Then
                            strDictDBColsForUpdate.Add(mapping.Key, mapping.Value)
                        End If
                    Next
                    ' remove PK column from update statement
                    strDictDBColsForUpdate.Remove("ID_Programm")
                    strSB.Append("update " & TableName & " set ")
                    For Each mapping In strDictDBColsForUpdate
                        ' Parameter names come from the mapping keys and column names from the
                        ' values, the same split used for insert.
                        strSB.Append("[" & mapping.Value & "]=@" & mapping.Key & ", ")
                    Next
                    ' remove trailing comma from update list
                    strSB.Remove(strSB.Length - 2, 2)
                    ' --> where clause will be set on calling level
                    _SQLUpdateString = strSB.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Used both as the SQL table alias and as the prefix of every selected column name, so
        ''' changing it affects the select text, the where clauses built by the Get methods, and
        ''' column lookup.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return "WebProgramme"
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Programme"
            End Get
        End Property

        ' --- Methods ---

        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            ' Clearing all three caches on any add, remove or reset of the filter keeps the SQL
            ' text consistent with the parameters built from the current filter.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(ByVal pstrConnectionString As String)
            _DA = New DataAccess With {
            .DBType = DataAccess.EnumDBType.SQL,
            .ConnectionString = pstrConnectionString
        }
            ' Removing first ensures the handler is attached only once; removing a handler that is
            ' not attached does nothing.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub


        ' --- Shared Methods ---

        ' --- Return new Entity ---
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As WebProgramm
            ' Column names are read from the reader so each field is located by its aliased name
            ' rather than by position; IndexOf needs an exact match.
            Dim strListColNames As List(Of String) = (From i In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(i)).ToList
            Dim intColIndex As Integer
            Dim lEntity As New WebProgramm

            With lEntity
                intColIndex = strListColNames.IndexOf(TableAlias & "ID_Programm")
                ' A column missing from the result, for example because PropertiesFilter excluded
                ' it, leaves that property at its default value.
                If intColIndex >= 0 Then .ID_Programm = DataAccess.CInt(pDataReader.Item(intColIndex))
                intColIndex = strListColNames.IndexOf(TableAlias & "KundeGUID")
                If intColIndex >= 0 Then .KundeGUID = DataAccess.CStr(pDataReader.Item(intColIndex))
                intColIndex = strListColNames.IndexOf(TableAlias & "ProgrammName")
                If intColIndex >= 0 Then .ProgrammName = DataAccess.CStr(pDataReader.Item(intColIndex))
                intColIndex = strListColNames.IndexOf(TableAlias & "Version")
                If intColIndex >= 0 Then .Version = DataAccess.CStr(pDataReader.Item(intColIndex))
                intColIndex = strListColNames.IndexOf(TableAlias & "ModulNr")
                If intColIndex >= 0 Then .ModulNr = DataAccess.CInt(pDataReader.Item(intColIndex))
                intColIndex = strListColNames.IndexOf(TableAlias & "GeändertAm")
                If intColIndex >= 0 Then .GeändertAm = DataAccess.CDate(pDataReader.Item(intColIndex))
            End With

            Return lEntity
        End Function

        ''' <summary>
        ''' Keys match the parameter names used in the cached SQL, and the same filter test is
        ''' applied so parameters and SQL text agree. ID_Programm is included here; Insert and
        ''' Update remove or replace it themselves.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As WebProgramm) As Dictionary(Of String, Object)
            Dim strDict As New Dictionary(Of String, Object)

            ' evaluate columns to be included in parameters
            With strDict
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ID_Programm") Then .Add("ID_Programm", pEntity.ID_Programm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundeGUID") Then .Add("KundeGUID", pEntity.KundeGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProgrammName") Then .Add("ProgrammName", pEntity.ProgrammName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Version") Then .Add("Version", pEntity.Version)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ModulNr") Then .Add("ModulNr", pEntity.ModulNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertAm") Then .Add("GeändertAm", pEntity.GeändertAm)
            End With

            Return strDict
        End Function

        Public Sub Delete(pintID_Programm As Integer, ByRef prefstrErrMsg As String)
            Dim strSQL As String
            Dim strDict As New Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                ' Delete ignores PropertiesFilter and the cached SQL, and removes by primary key
                ' alone.
                strSQL = "delete from " & WebProgrammRepository.TableName & " where [ID_Programm] = @ID_Programm"
                strDict.Add("ID_Programm", pintID_Programm)

                DA.DBNonQuery(String.Empty, strSQL, strDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
        Public Sub DeleteByKundeGUID(pstrKundeGUID As String, ByRef prefstrErrMsg As String)
            Dim strSQL As String
            Dim strDict As New Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                ' For an empty or Nothing GUID the condition widens to "([KundeGUID] = @KundeGUID
                ' or [KundeGUID] is null)", so rows holding NULL are deleted as well; otherwise
                ' only exact matches are removed.
                strSQL = "delete from " & WebProgrammRepository.TableName & " where ([KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or [KundeGUID] is null)", ")")
                strDict.Add("KundeGUID", pstrKundeGUID)

                DA.DBNonQuery(String.Empty, strSQL, strDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Function GetByID_Programm(pintID_Programm As Integer, ByRef prefstrErrMsg As String) As WebProgramm
            Dim lEntity As WebProgramm = Nothing
            Dim lResultList As List(Of WebProgramm)
            Dim strSQLSelect As String
            Dim strDict As New Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                ' The alias prefix is required because this clause is appended to the select text,
                ' which names the table by TableAlias.
                strSQLSelect = "where " & WebProgrammRepository.TableAlias & ".[ID_Programm] = @ID_Programm"
                strDict.Add("ID_Programm", pintID_Programm)

                ' GetList resets prefstrErrMsg and, on failure, sets it and returns an empty list,
                ' so the Count check below still runs and Nothing is returned.
                lResultList = GetList(strSQLSelect, strDict, prefstrErrMsg)
                If lResultList.Count > 0 Then lEntity = lResultList(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lEntity
        End Function

        Public Function GetByKundeGUIDProgrammName(pstrKundeGUID As String, pstrProgrammName As String, ByRef prefstrErrMsg As String) As WebProgramm
            Dim lEntity As WebProgramm = Nothing
            Dim lResultList As List(Of WebProgramm)
            Dim strSQLSelect As String
            Dim strDict As New Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                ' The same empty-or-Nothing widening to NULL applies to each of the two conditions
                ' independently, and both must hold.
                strSQLSelect = "where (" & WebProgrammRepository.TableAlias & ".[KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or " & WebProgrammRepository.TableAlias & ".[KundeGUID] is null)", ")")
                strSQLSelect = strSQLSelect & " and (" & WebProgrammRepository.TableAlias & ".[ProgrammName] = @ProgrammName" & If(String.IsNullOrEmpty(pstrProgrammName), " or " & WebProgrammRepository.TableAlias & ".[ProgrammName] is null)", ")")
                strDict.Add("KundeGUID", pstrKundeGUID)
                strDict.Add("ProgrammName", pstrProgrammName)

                lResultList = GetList(strSQLSelect, strDict, prefstrErrMsg)
                ' No order by clause is added, so when several rows match, the one returned is
                ' whichever the database delivers first.
                If lResultList.Count > 0 Then lEntity = lResultList(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lEntity
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after a space and may hold any trailing clause starting with
        ''' where. The list is created up front so an exception leaves an empty list rather than
        ''' Nothing.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of WebProgramm)
            Dim lResultList As New List(Of WebProgramm)
            Dim strSQL As String
            prefstrErrMsg = ""
            Try
                strSQL = SQLSelectString & " " & pstrAddSQL
                ' DBSelect receives CreateEntityFromDataReader as the row converter; OfType keeps
                ' only WebProgramm items from its result.
                lResultList = DA.DBSelect(String.Empty, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of WebProgramm).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lResultList
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of WebProgramm)
            Dim lResultList As List(Of WebProgramm)

            ' An empty clause and Nothing parameters select every row of the table.
            lResultList = GetList("", Nothing, prefstrErrMsg)

            Return lResultList
        End Function

        Public Function GetListByKundeGUID(pstrKundeGUID As String, ByRef prefstrErrMsg As String) As List(Of WebProgramm)
            Dim lResultList As New List(Of WebProgramm)
            Dim strSQLSelect As String
            Dim strDict As New Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                ' Same NULL widening as in DeleteByKundeGUID, here with the alias prefix needed by
                ' the select.
                strSQLSelect = "where (" & WebProgrammRepository.TableAlias & ".[KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or " & WebProgrammRepository.TableAlias & ".[KundeGUID] is null)", ")")
                strDict.Add("KundeGUID", pstrKundeGUID)
                lResultList = GetList(strSQLSelect, strDict, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lResultList
        End Function

        Public Sub Insert(pEntity As WebProgramm, ByRef prefstrErrMsg As String)
            Dim strSQL As String
            Dim strDict As Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                strSQL = SQLInsertString
                strDict = CreateParamsDictFromEntity(pEntity)
                ' remove PK column from parameters
                strDict.Remove("ID_Programm")
                DA.DBNonQuery(String.Empty, strSQL, strDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As WebProgramm, ByRef prefstrErrMsg As String)
            Dim strSQL As String
            Dim strDict As Dictionary(Of String, Object)
            prefstrErrMsg = ""
            Try
                ' The where clause is added here because SQLUpdateString deliberately ends after
                ' the set list.
                strSQL = SQLUpdateString & " where [ID_Programm] = @ID_Programm"
                strDict = CreateParamsDictFromEntity(pEntity)
                ' Removing the key first prevents a duplicate key when it is added again below,
                ' and keeps it out of the set list's parameters.
                strDict.Remove("ID_Programm")
                Dim lstrDict As New Dictionary(Of String, Object)
                strDict.ToList.ForEach(Sub(kvp) lstrDict.Add(kvp.Key, kvp.Value))
                ' ID_Programm is always supplied for the where clause, even when PropertiesFilter
                ' leaves it out of the entity parameters.
                lstrDict.Add("ID_Programm", pEntity.ID_Programm)

                DA.DBNonQuery(String.Empty, strSQL, lstrDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class

End Namespace
