' Reads and writes rows of one table through a shared data-access object, converting between rows
' and project-sync-check entities. DBColumnMapping is the single list of entity names and column
' names from which the insert, select and update statements are built and cached. PropertiesFilter
' narrows those statements to a subset of columns; any change to it clears the cached statements
' so that they are rebuilt on next use. Select results are mapped back to entities by aliased
' column names, and every public operation reports failure through a ByRef message rather than
' throwing.
Namespace Common.VB.Data.Repositories
    Public Class TeltaLiaCloudProjektSynchroPrüfungRepository

        ''' <summary>
        ''' Set only by the constructor; every statement builder and query method reads it through
        ''' DA.
        ''' </summary>
        Private _DA As Classes.DataAccess

        Private ReadOnly Property DA As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Built lazily on first access and then shared by all instances. The key is the entity
        ''' property and SQL parameter name, and the value is the database column name; here both
        ''' are identical. The statement builders, CreateEntityFromDataReader and
        ''' CreateParamsDictFromEntity must all stay in step with this list.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String) From {
                        {"RecordNr", "RecordNr"},
                        {"PrjNr", "PrjNr"},
                        {"Reparatur", "Reparatur"},
                        {"ÄnderungsdatumAppsLetztePrüfung", "ÄnderungsdatumAppsLetztePrüfung"},
                        {"ÄnderungsdatumVelvelorLetztePrüfung", "ÄnderungsdatumVelvelorLetztePrüfung"},
                        {"BearbeitetAm", "BearbeitetAm"},
                        {"BearbeitetVon", "BearbeitetVon"},
                        {"ErstelltAm", "ErstelltAm"},
                        {"ErstelltVon", "ErstelltVon"}
                    }
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Public Shared ReadOnly Property DBName As String
            Get
                Return "XEVDAVEL"
            End Get
        End Property

        ''' <summary>
        ''' An empty collection means all mapped columns. Otherwise only mapping keys contained in
        ''' it are used by the statement builders and by CreateParamsDictFromEntity. Names not in
        ''' the mapping are ignored.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sbSQL As New Text.StringBuilder

                    'Get the columns filtered
                    Dim dicColumns As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumns.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is never written by an insert; Insert removes the matching
                    ' parameter as well.
                    dicColumns.Remove("RecordNr")

                    Dim lstParameters As List(Of String) = dicColumns.Values.ToList
                    Dim lstColumns As List(Of String) = dicColumns.Keys.ToList
                    sbSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sbSQL.Append(" ([" & String.Join("], [", lstParameters) & "])")
                    sbSQL.Append(" values (@" & String.Join(", @", lstColumns) & ")")
                    _SQLInsertString = sbSQL.ToString()
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""
        ''' <summary>
        ''' Produces "select A.[col] as [Acol], ... from &lt;table&gt; as A", where A is TableAlias.
        ''' GetList appends its where clause after this, so any condition must qualify columns with
        ''' TableAlias.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sbSQL As New Text.StringBuilder

                    'Get the columns filtered
                    Dim dicColumns As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumns.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    sbSQL.Append("select ")
                    'Use the filtered columns
                    For Each kvp As KeyValuePair(Of String, String) In dicColumns
                        ' Each column is aliased as TableAlias plus the mapping key, e.g.
                        ' [TELTALIAProjekPrjNr]. CreateEntityFromDataReader finds the columns by
                        ' exactly these names.
                        sbSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the trailing ", " left by the last column.
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    sbSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = sbSQL.ToString()
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""
        ''' <summary>
        ''' Holds only the set part and is cached without a where clause; Update appends the
        ''' RecordNr condition to a local copy on each call, so the cached text stays reusable.
        ''' RecordNr is excluded, so the key column is never changed.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sbSQL As New Text.StringBuilder

                    'Get the columns filtered
                    Dim dicColumns As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumns.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dicColumns.Remove("RecordNr")

                    sbSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    'Use the filtered columns
                    For Each kvp As KeyValuePair(Of String, String) In dicColumns
                        sbSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    _SQLUpdateString = sbSQL.ToString()
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Concatenates the first six characters of DBName and of TableName, which gives
        ''' "XEVDAVProjek" for the current values. The select aliases and the reader lookup both
        ''' depend on this exact prefix.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Left takes at most six characters of each name: "TELTALIA" & "Projek" =
                ' "TELTALIAProjek".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "ProjektSynchroPrüfung"
            End Get
        End Property

        ''' <summary>
        ''' Clearing the caches forces the next use of each statement to rebuild it from the current
        ''' filter. Without this, statements built before a filter change would keep their old
        ''' column list.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(pDA As Classes.DataAccess)
            _DA = pDA
            ' Removing first keeps the handler subscribed only once to this instance's collection.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared so it can be passed to DBSelect as a row mapper. Each column is looked up by
        ''' TableAlias plus the property name. A column absent from the result, for example one
        ''' excluded by PropertiesFilter, leaves that property at the entity's default instead of
        ''' raising an error. Values are converted with the DataAccess conversion helpers.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.TeltaLiaCloudProjektSynchroPrüfung
            ' Reads the result's column names once so that each property needs only a list search,
            ' not a reader call.
            Dim lstColumns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(AddressOf pDataReader.GetName).ToList
            Dim lngPos As Integer
            Dim Entity As New Entities.TeltaLiaCloudProjektSynchroPrüfung
            With Entity
                lngPos = lstColumns.IndexOf(TableAlias & "RecordNr")
                If lngPos >= 0 Then .RecordNr = Classes.DataAccess.[CInt](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "PrjNr")
                If lngPos >= 0 Then .PrjNr = Classes.DataAccess.[CStr](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "Reparatur")
                If lngPos >= 0 Then .Reparatur = Classes.DataAccess.[CBool](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "ÄnderungsdatumAppsLetztePrüfung")
                If lngPos >= 0 Then .ÄnderungsdatumAppsLetztePrüfung = Classes.DataAccess.[CDate](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "ÄnderungsdatumVelvelorLetztePrüfung")
                If lngPos >= 0 Then .ÄnderungsdatumVelvelorLetztePrüfung = Classes.DataAccess.[CDate](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "BearbeitetAm")
                If lngPos >= 0 Then .BearbeitetAm = Classes.DataAccess.[CDate](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "BearbeitetVon")
                If lngPos >= 0 Then .BearbeitetVon = Classes.DataAccess.[CStr](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "ErstelltAm")
                If lngPos >= 0 Then .ErstelltAm = Classes.DataAccess.[CDate](pDataReader(lngPos))
                lngPos = lstColumns.IndexOf(TableAlias & "ErstelltVon")
                If lngPos >= 0 Then .ErstelltVon = Classes.DataAccess.[CStr](pDataReader(lngPos))
            End With
            Return Entity
        End Function

        ''' <summary>
        ''' Keys match the @ parameter names in the cached statements, and the same filter test
        ''' keeps the parameter set aligned with the columns those statements contain. RecordNr is
        ''' included only when the filter allows it; Insert and Update handle it themselves.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.TeltaLiaCloudProjektSynchroPrüfung) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ÄnderungsdatumAppsLetztePrüfung") Then .Add("ÄnderungsdatumAppsLetztePrüfung", pEntity.ÄnderungsdatumAppsLetztePrüfung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ÄnderungsdatumVelvelorLetztePrüfung") Then .Add("ÄnderungsdatumVelvelorLetztePrüfung", pEntity.ÄnderungsdatumVelvelorLetztePrüfung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then .Add("BearbeitetAm", pEntity.BearbeitetAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then .Add("BearbeitetVon", pEntity.BearbeitetVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltAm") Then .Add("ErstelltAm", pEntity.ErstelltAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltVon") Then .Add("ErstelltVon", pEntity.ErstelltVon)
            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' prefstrErrMsg is empty on success and holds the formatted exception text on failure;
        ''' this applies to every public method here.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub DeleteByPrjNrReparatur(pstrPrjNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName)
                strSQL &= " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")")
                strSQL &= " and ([Reparatur] = @Reparatur" & If(pbolReparatur = False, " or [Reparatur] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("PrjNr", pstrPrjNr)
                dicParams.Add("Reparatur", pbolReparatur)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same NULL-matching rules as DeleteByPrjNrReparatur, but qualifies the columns
        ''' with TableAlias because the condition is appended to the aliased select. Only the first
        ''' returned row is used, and no ordering is requested. The function returns Nothing when no
        ''' row matches or an error occurs.
        ''' </summary>
        Public Function GetByPrjNrReparatur(pstrPrjNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Entities.TeltaLiaCloudProjektSynchroPrüfung
            GetByPrjNrReparatur = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[Reparatur] = @Reparatur" & If(pbolReparatur = False, " or " & TableAlias & ".[Reparatur] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("PrjNr", pstrPrjNr)
                dicParams.Add("Reparatur", pbolReparatur)
                ' GetList catches its own errors, sets prefstrErrMsg and returns an empty list, so
                ' a failed query ends here as Nothing together with the message.
                Dim lstEntities As List(Of Entities.TeltaLiaCloudProjektSynchroPrüfung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then GetByPrjNrReparatur = lstEntities(0)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the record does not exist or the query fails.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.TeltaLiaCloudProjektSynchroPrüfung
            GetByRecordNr = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Dim lstEntities As List(Of Entities.TeltaLiaCloudProjektSynchroPrüfung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then GetByRecordNr = lstEntities(0)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after the cached select text, so it must be a where or similar
        ''' clause using TableAlias-qualified columns. An empty string with Nothing parameters reads
        ''' the whole table. OfType keeps only entity instances from the rows DBSelect returns.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.TeltaLiaCloudProjektSynchroPrüfung)
            GetList = New List(Of Entities.TeltaLiaCloudProjektSynchroPrüfung)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                GetList = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.TeltaLiaCloudProjektSynchroPrüfung).ToList
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns every row, limited to the filtered columns, or an empty list with prefstrErrMsg
        ''' set on failure.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.TeltaLiaCloudProjektSynchroPrüfung)
            GetList = GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Only the filtered columns are written; columns left out receive whatever default the
        ''' database applies.
        ''' </summary>
        Public Sub Insert(pEntity As Entities.TeltaLiaCloudProjektSynchroPrüfung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The insert statement has no @RecordNr placeholder, so the entity's RecordNr is
                ' never sent.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As Entities.TeltaLiaCloudProjektSynchroPrüfung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                ' The local string gets its own where clause; the cached set part is not changed.
                strSQL &= " where [RecordNr] = @RecordNr"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed from the filtered parameters and added again afterwards.
                ' This makes @RecordNr present for the where clause even when PropertiesFilter
                ' leaves RecordNr out, and avoids a duplicate key when it includes it.
                dicParams.Remove("RecordNr")
                Dim dicParamsNew As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp) dicParamsNew.Add(kvp.Key, kvp.Value))
                dicParamsNew.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParamsNew)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
