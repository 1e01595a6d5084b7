' A repository that reads and writes rows of the EingabeWerte table in the InfoDB database,
' converting them to and from InfoDBEingabeWert entities through a DataAccess object passed to the
' constructor. The insert, select and update statements are built from DBColumnMapping, cut down
' by PropertiesFilter, and cached until the filter changes. The same filter decides which
' parameters CreateParamsDictFromEntity supplies, so the placeholders and the parameters match.
' Selects left join the Konfig table, and CreateEntityFromDataReader maps the aliased result
' columns back onto the entity and its Konfig. Errors are never thrown to callers; each public
' method returns the message through its ByRef prefstrErrMsg argument instead.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

    Public Class InfoDBEingabeWertRepository

#Region " Properties"
        ''' <summary>
        ''' Set once in the constructor and used for every table-name lookup and every statement
        ''' this repository runs.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess

        ''' <summary>
        ''' Shared by all instances and filled on first access, so every repository sees the same
        ''' property-to-column pairs.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Keys are entity property names, which also serve as SQL parameter names and as alias
        ''' suffixes; values are the database column names. Here each pair is identical, but the
        ''' statement builders read both sides separately.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add(NameOf(InfoDBEingabeWert.RecordNr), "RecordNr")
                        .Add(NameOf(InfoDBEingabeWert.KonfigurationGUID), "KonfigurationGUID")
                        .Add(NameOf(InfoDBEingabeWert.Bereich), "Bereich")
                        .Add(NameOf(InfoDBEingabeWert.Nr), "Nr")
                        .Add(NameOf(InfoDBEingabeWert.Wert), "Wert")
                        .Add(NameOf(InfoDBEingabeWert.GeändertWer), "GeändertWer")
                        .Add(NameOf(InfoDBEingabeWert.GeändertWann), "GeändertWann")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Used both for the DataAccess calls and, through its first six characters, to build
        ''' TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "InfoDB"
            End Get
        End Property

        ''' <summary>
        ''' Names of the entity properties to read and write; an empty collection means all mapped
        ''' properties. The entry "Konfig" controls whether selects join the Konfig table. Changing
        ''' the collection clears the cached SQL strings through the CollectionChanged handler.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' Cache for SQLInsertString; an empty value means it must be rebuilt.
        ''' </summary>
        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim dicProps As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicProps.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' Remove returns False without error when the filter had already left RecordNr
                    ' out.
                    dicProps.Remove(NameOf(InfoDBEingabeWert.RecordNr))
                    ' The column list and the placeholder list both come from the same dictionary,
                    ' which keeps the column and parameter positions aligned.
                    Dim DBFieldNames = dicProps.Values.ToList()
                    Dim ParamsPropNames = dicProps.Keys.ToList()

                    strSQL.Append($"insert into {DA.GetTableName(DBName, TableName)}")
                    strSQL.Append($" ([{String.Join("], [", DBFieldNames)}])")
                    strSQL.Append($" values (@{String.Join(", @", ParamsPropNames)})")
                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Cache for SQLSelectString; it is cleared whenever PropertiesFilter changes.
        ''' </summary>
        Private _SQLSelectString As String = ""

        ''' <summary>
        ''' das Statement über die relevanten Spalten in den ListItem erzeugen, es umfasst einen Alias für die Spaltennamen:
        ''' "select Tabelle.[recID] as [Tabellerecid]"
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                ' Each column is aliased as TableAlias plus property name, for example
                ' "InfoDBEingab.[Wert] as [InfoDBEingabWert]"; CreateEntityFromDataReader searches
                ' for exactly these aliases.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim dicProps As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicProps.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    strSQL.Append("select ")
                    For Each kvp In dicProps
                        strSQL.Append($"{TableAlias}.[{kvp.Value}] as [{TableAlias}{kvp.Key}], ")
                    Next

                    ' The Konfig columns are added in full, using the other repository's own
                    ' mapping and alias, and not filtered by individual property names.
                    Dim blnIncludeKonfig As Boolean = PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Konfig")
                    If blnIncludeKonfig Then
                        For Each kvp In InfoDBKonfigRepository.DBColumnMapping
                            strSQL.Append($"{InfoDBKonfigRepository.TableAlias}.[{kvp.Value}] as [{InfoDBKonfigRepository.TableAlias}{kvp.Key}], ")
                        Next
                    End If

                    ' Drops the trailing ", " left by the last appended column before the from
                    ' clause.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    strSQL.Append($" from ")
                    ' Only the joined Konfig table goes through GetFullTableName; the own table
                    ' uses GetTableName like the other statements here.
                    strSQL.Append($"{DA.GetTableName(DBName, TableName)} as {TableAlias}")
                    ' A left join keeps value rows that have no matching Konfig row, whose Konfig
                    ' columns then come back as null.
                    If blnIncludeKonfig Then
                        strSQL.Append($" left join {DA.GetFullTableName(InfoDBKonfigRepository.DBName, InfoDBKonfigRepository.TableName)} as {InfoDBKonfigRepository.TableAlias}")
                        strSQL.Append($" on {TableAlias}.[KonfigurationGUID] = {InfoDBKonfigRepository.TableAlias}.[KonfigurationGUID]")
                    End If
                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""

        ''' <summary>
        ''' Produces only the "update ... set" part, without a where clause; Update appends the
        ''' RecordNr condition on each call. RecordNr is removed here so the key is never part of
        ''' the set list.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim dicProps As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicProps.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    dicProps.Remove(NameOf(InfoDBEingabeWert.RecordNr))
                    strSQL.Append($"update {DA.GetTableName(DBName, TableName)} set ")
                    For Each kvp In dicProps
                        ' The parameter name is the property name, so it matches the keys from
                        ' CreateParamsDictFromEntity.
                        strSQL.Append($"[{kvp.Value}]=@{kvp.Key}, ")
                    Next
                    ' Removes the final ", " after the last assignment.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Combines the first six characters of each name: "InfoDB" and "Eingab" give
        ''' "InfoDBEingab". Left returns the whole string when it is shorter than six characters.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get
                Return "EingabeWerte"
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Clears all three caches, so the next access to each SQL property rebuilds it with the
        ''' new filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Collections.Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' Removing the handler before adding it ensures it is attached only once.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            Me._DA = pDA
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared so that DBSelect can call it through AddressOf for each row. Each property is set
        ''' only if its aliased column is in the result, so selects narrowed by PropertiesFilter
        ''' leave the other properties at their defaults. Konfig is always handed to
        ''' InfoDBKonfigRepository, which reads the same row by its own alias.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As InfoDBEingabeWert
            ' The list index equals the reader's column ordinal, so IndexOf returns the ordinal to
            ' read, or -1 when the column is missing.
            Dim intColIndexToPropMap As List(Of String) = (From index As Integer In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(index)).ToList
            Dim Result As New InfoDBEingabeWert
            Dim intIdx As Integer
            With Result
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}RecordNr")
                If intIdx >= 0 Then .RecordNr = DataAccess.CInt(pDataReader.Item(intIdx))
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}KonfigurationGUID")
                If intIdx >= 0 Then .KonfigurationGUID = DataAccess.CStr(pDataReader.Item(intIdx))
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}Bereich")
                If intIdx >= 0 Then .Bereich = DataAccess.CStr(pDataReader.Item(intIdx))
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}Nr")
                If intIdx >= 0 Then .Nr = DataAccess.CStr(pDataReader.Item(intIdx))
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}Wert")
                If intIdx >= 0 Then .Wert = DataAccess.CStr(pDataReader.Item(intIdx))
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}GeändertWer")
                If intIdx >= 0 Then .GeändertWer = DataAccess.CStr(pDataReader.Item(intIdx))
                intIdx = intColIndexToPropMap.IndexOf($"{TableAlias}GeändertWann")
                ' The Konfig columns carry a different alias prefix, so they cannot collide with
                ' the value columns looked up above.
                If intIdx >= 0 Then .GeändertWann = DataAccess.CDate(pDataReader.Item(intIdx))
                .Konfig = InfoDBKonfigRepository.CreateEntityFromDataReader(pDataReader)
            End With
            Return Result
        End Function

        ''' <summary>
        ''' Applies the same PropertiesFilter test as the SQL builders, so the parameters match the
        ''' placeholders of the cached statements. RecordNr is included here, and Insert and Update
        ''' decide what to do with it.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As InfoDBEingabeWert) As Dictionary(Of String, Object)
            Dim DBParamsDict As New Dictionary(Of String, Object)
            With DBParamsDict
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.RecordNr)) Then _
                    .Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.KonfigurationGUID)) Then _
                    .Add(NameOf(pEntity.KonfigurationGUID), pEntity.KonfigurationGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Bereich)) Then _
                    .Add(NameOf(pEntity.Bereich), pEntity.Bereich)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Nr)) Then _
                    .Add(NameOf(pEntity.Nr), pEntity.Nr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Wert)) Then _
                    .Add(NameOf(pEntity.Wert), pEntity.Wert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.GeändertWer)) Then _
                    .Add(NameOf(pEntity.GeändertWer), pEntity.GeändertWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.GeändertWann)) Then _
                    .Add(NameOf(pEntity.GeändertWann), pEntity.GeändertWann)
            End With
            Return DBParamsDict
        End Function

        ''' <summary>
        ''' Deletes a single row by its key. Failures are returned in prefstrErrMsg, which is reset
        ''' to empty at the start.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sql As String = $"delete from {DA.GetTableName(DBName, TableName)} where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object) From {
                    {"RecordNr", pintRecordNr}
                }
                DA.DBNonQuery(DBName, sql, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Delete(plisRecordNr As IEnumerable(Of Integer), ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' An empty sequence returns before any SQL is run, with prefstrErrMsg left empty.
                If plisRecordNr.Count = 0 Then Exit Sub

                Dim DBParamsDict As New Dictionary(Of String, Object)
                Dim sql As String = $"delete from {DA.GetTableName(DBName, TableName)} where [RecordNr] in ("
                For i = 0 To plisRecordNr.Count - 1
                    sql &= $"@RecordNr{i + 1}"
                    If i < plisRecordNr.Count - 1 Then sql &= ", "
                    DBParamsDict.Add($"RecordNr{i + 1}", plisRecordNr(i))
                Next i
                sql &= ")"
                DA.DBNonQuery(DBName, sql, DBParamsDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub DeleteByKonfigurationGUID(pstrKonfigurationGUID As String, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' For a null or empty GUID the condition becomes "([KonfigurationGUID] =
                ' @KonfigurationGUID or [KonfigurationGUID] is null)", so rows whose column is
                ' null are also deleted; otherwise only the equality test is used.
                Dim sql As String = $"delete from {DA.GetTableName(DBName, TableName)} where ([KonfigurationGUID] = @KonfigurationGUID{If(String.IsNullOrEmpty(pstrKonfigurationGUID), " or [KonfigurationGUID] is null)", ")")}"
                Dim dicParams As New Dictionary(Of String, Object) From {
                        {"KonfigurationGUID", pstrKonfigurationGUID}
                    }
                DA.DBNonQuery(DBName, sql, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first row matching all three keys, or Nothing. Each empty or null argument
        ''' also matches null in its column, using the same pattern as DeleteByKonfigurationGUID.
        ''' Errors from GetList remain in prefstrErrMsg.
        ''' </summary>
        Public Function GetByBereichNrKonfigurationGUID(pstrBereich As String, pstrNr As String, pstrKonfigurationGUID As String, ByRef prefstrErrMsg As String) As InfoDBEingabeWert
            GetByBereichNrKonfigurationGUID = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQLWhere As String = $"where ({TableAlias}.[Bereich] = @Bereich{If(String.IsNullOrEmpty(pstrBereich), $" or {TableAlias}.[Bereich] is null)", ")")}"
                strSQLWhere &= $" and ({TableAlias}.[Nr] = @Nr{If(String.IsNullOrEmpty(pstrNr), $" or {TableAlias}.[Nr] is null)", ")")}"
                strSQLWhere &= $" and ({TableAlias}.[KonfigurationGUID] = @KonfigurationGUID{If(String.IsNullOrEmpty(pstrKonfigurationGUID), $" or {TableAlias}.[KonfigurationGUID] is null)", ")")}"

                Dim dicParams As New Dictionary(Of String, Object) From {
                        {"Bereich", pstrBereich},
                        {"Nr", pstrNr},
                        {"KonfigurationGUID", pstrKonfigurationGUID}
                    }
                ' GetList always returns a list, which is empty on failure, so the Count check is
                ' safe.
                Dim lisRecords As List(Of InfoDBEingabeWert) = GetList(strSQLWhere, dicParams, prefstrErrMsg) ' Abfrage in Funktion kann ich warten
                If lisRecords.Count > 0 Then
                    GetByBereichNrKonfigurationGUID = lisRecords(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Looks up one row by key; returns Nothing when no row is found or the query fails.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As InfoDBEingabeWert
            GetByRecordNr = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQLWhere As String = $"where {TableAlias}.[RecordNr] = @RecordNr"

                Dim dicParams As New Dictionary(Of String, Object) From {
                        {"RecordNr", pintRecordNr}
                    }
                Dim lisRecords As List(Of InfoDBEingabeWert) = GetList(strSQLWhere, dicParams, prefstrErrMsg) ' Abfrage in Funktion kann ich warten
                If lisRecords.Count > 0 Then
                    GetByRecordNr = lisRecords(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Appends the caller's where text, which may use TableAlias and the Konfig alias, to the
        ''' cached select. Because the return value starts as an empty list, a failure returns an
        ''' empty list together with the message.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of InfoDBEingabeWert)
            GetList = New List(Of InfoDBEingabeWert)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = $"{SQLSelectString} {pstrAddSQL}"
                ' OfType keeps only the InfoDBEingabeWert items from the rows that DBSelect
                ' returns.
                Return DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of InfoDBEingabeWert).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Passes no where clause and no parameters, so every row is read with its Konfig columns.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of InfoDBEingabeWert)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Returns the values for Bereich and Nr, leaving out values whose Konfig has Gelöscht set.
        ''' The Gelöscht condition also accepts null, which keeps value rows without a Konfig from
        ''' the left join. Because the where text uses the Konfig alias, the select needs the join,
        ''' which is present only when PropertiesFilter is empty or contains "Konfig".
        ''' </summary>
        Public Function GetListByBereichNr(pstrBereich As String, pstrNr As String, pbolListeMitPflichtfeldernAuffüllen As Boolean, ByRef prefstrErrMsg As String) As List(Of InfoDBEingabeWert)
            prefstrErrMsg = ""
            Try
                Dim strSQLWhere As String = $"where ({TableAlias}.[Bereich] = @Bereich{If(String.IsNullOrEmpty(pstrBereich), $" or {TableAlias}.[Bereich] is null)", ")")}"
                strSQLWhere &= $" and ({TableAlias}.[Nr] = @Nr{If(String.IsNullOrEmpty(pstrNr), $" or {TableAlias}.[Nr] is null)", ")")}"
                strSQLWhere &= $" and ({InfoDBKonfigRepository.TableAlias}.[Gelöscht] = @BoolFalse " & $" or {InfoDBKonfigRepository.TableAlias}.[Gelöscht] is null)"
                Dim dicParams As New Dictionary(Of String, Object) From {
                    {"Bereich", pstrBereich},
                    {"Nr", pstrNr},
                    {"BoolFalse", False}
                }
                Dim lisValues As List(Of InfoDBEingabeWert) = GetList(strSQLWhere, dicParams, prefstrErrMsg) ' Abfrage in Funktion kann ich warten
                ' Returns an empty list, not a partial one, when the query failed; the message is
                ' still set.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New List(Of InfoDBEingabeWert)

                Dim repoInfoDBKonfig = New InfoDBKonfigRepository(DA)

                Dim lisPflichtFelder As New List(Of InfoDBKonfig)
                ' When requested, each Konfig row returned for the Bereich that has no stored
                ' value gets an unsaved placeholder entity, so the caller sees every such field.
                If pbolListeMitPflichtfeldernAuffüllen Then
                    Dim lisKonfig As List(Of InfoDBKonfig) = repoInfoDBKonfig.GetList(pstrBereich, True, False, False, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New List(Of InfoDBEingabeWert)
                    lisPflichtFelder.AddRange(lisKonfig)
                End If
                For Each item In lisPflichtFelder
                    ' The GUIDs are compared ignoring case. For example, a Konfig with GUID "AB"
                    ' is matched by a value stored with "ab", so no placeholder is added for it.
                    If IsNothing(lisValues.FirstOrDefault(Function(ew) String.Equals(ew.KonfigurationGUID, item.KonfigurationGUID, StringComparison.InvariantCultureIgnoreCase))) Then
                        ' The placeholder has RecordNr 0 and no Wert. It carries only the Konfig
                        ' and the requested Nr and is not written to the database.
                        lisValues.Add(New InfoDBEingabeWert() With {
                            .Konfig = item,
                            .Nr = pstrNr
                        })
                    End If
                Next
                ' Existing values and placeholders are sorted together by the Konfig's
                ' ReihenfolgeNr, which gives the display order.
                Return lisValues.OrderBy(Function(ew) ew.Konfig.ReihenfolgeNr).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of InfoDBEingabeWert)
            End Try
        End Function

        Public Function GetListByKonfigurationGUID(pstrKonfigurationGUID As String, ByRef prefstrErrMsg As String) As List(Of InfoDBEingabeWert)
            prefstrErrMsg = ""
            Try
                ' A null or empty GUID also returns rows whose KonfigurationGUID is null.
                Dim strSQLWhere As String = $"where ({TableAlias}.[KonfigurationGUID] = @KonfigurationGUID{If(String.IsNullOrEmpty(pstrKonfigurationGUID), $" or {TableAlias}.[KonfigurationGUID] is null)", ")")}"

                Dim dicParams As New Dictionary(Of String, Object) From {
                        {"KonfigurationGUID", pstrKonfigurationGUID}
                    }
                Return GetList(strSQLWhere, dicParams, prefstrErrMsg) ' Abfrage in Funktion kann ich warten
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of InfoDBEingabeWert)
            End Try
        End Function

        ''' <summary>
        ''' Uses the cached insert, which has no RecordNr placeholder, so RecordNr is removed from
        ''' the parameters as well.
        ''' </summary>
        Public Sub Insert(pEntity As InfoDBEingabeWert, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sql As String = SQLInsertString
                Dim DBParamsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DBParamsDict.Remove(NameOf(pEntity.RecordNr))
                DA.DBNonQuery(DBName, sql, DBParamsDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Sets the filtered columns of the row identified by pEntity.RecordNr.
        ''' </summary>
        Public Sub Update(pEntity As InfoDBEingabeWert, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sql As String = SQLUpdateString
                sql &= " where [RecordNr] = @RecordNr"
                Dim DBParamsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is taken out of the filtered parameters and added again after all the
                ' others, so it is always supplied for the where clause, even when
                ' PropertiesFilter leaves it out. With the filter {"Wert"}, for example, the
                ' parameters become Wert and then RecordNr, for "update <table> set [Wert]=@Wert
                ' where [RecordNr] = @RecordNr".
                DBParamsDict.Remove(NameOf(pEntity.RecordNr))
                Dim DBUpdateParamsDict As New Dictionary(Of String, Object)
                DBParamsDict.ToList.ForEach(Sub(kvp) DBUpdateParamsDict.Add(kvp.Key, kvp.Value))
                DBUpdateParamsDict.Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)
                DA.DBNonQuery(DBName, sql, DBUpdateParamsDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
#End Region

    End Class
End Namespace
