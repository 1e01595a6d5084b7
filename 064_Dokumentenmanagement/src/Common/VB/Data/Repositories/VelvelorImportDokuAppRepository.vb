' Reads, inserts and deletes rows of the ImportDokuApp table in the Velvelor database and maps
' them to VelvelorImportDokuApp entities, using the DataAccess instance passed to the constructor.
' The insert and select SQL is built on first use from DBColumnMapping, limited to the names in
' PropertiesFilter when that collection is not empty, and cached per instance. Any change to
' PropertiesFilter clears those caches, so the next call rebuilds the SQL. The select gives each
' column an alias prefixed with TableAlias, and CreateEntityFromDataReader looks up exactly those
' aliases when it fills an entity. The public methods report failures through a ByRef error
' message instead of throwing.
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

    Public Class VelvelorImportDokuAppRepository

#Region "Private Properties"

        Private _DA As Classes.DataAccess

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Shared by all instances; maps each entity property and SQL parameter name (key) to its
        ''' table column name (value). Here every key equals its value.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built lazily on the first read and reused afterwards, so every generated
                ' statement lists the columns in this insertion order.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("PrjNr", "PrjNr")
                        .Add("PrjSuchbegriff", "PrjSuchbegriff")
                        .Add("Reparatur", "Reparatur")
                        .Add("FileName", "FileName")
                        .Add("ImportDatum", "ImportDatum")
                        .Add("DokuBezeichnung", "DokuBezeichnung")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Velvelor"
            End Get
        End Property

        Private ReadOnly Property DA As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Names of the entity properties to include in the generated SQL and in the insert
        ''' parameters. An empty collection means every mapped column is used.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' An empty string marks the cache as not built. The getter rebuilds it whenever it is
        ''' empty, which also happens after a filter change.
        ''' </summary>
        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim FilteredColumnMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        ' A mapped name is kept when the filter is empty or lists it. Names in the
                        ' filter that are missing from DBColumnMapping are simply ignored.
                        If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key)) Then
                            FilteredColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    Dim lstTableValues As List(Of String) =
                        FilteredColumnMapping.Values.ToList
                    Dim lstParamValues As List(Of String) =
                        FilteredColumnMapping.Keys.ToList

                    ' With no filter, the result has the form "insert into <table> ([PrjNr],
                    ' [PrjSuchbegriff], ...) values (@PrjNr, @PrjSuchbegriff, ...)". Column names
                    ' come from the mapping values and parameter names from its keys.
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strSQL.Append(" ([" & String.Join("], [", lstTableValues) & "])")
                    strSQL.Append(" values (@" & String.Join(", @", lstParamValues) & ")")

                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""

        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim FilteredColumnMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key)) Then
                            FilteredColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    strSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In FilteredColumnMapping
                        ' With TableAlias "VelvelImport", PrjNr becomes "VelvelImport.[PrjNr] as
                        ' [VelvelImportPrjNr], ". This is the alias that
                        ' CreateEntityFromDataReader searches for.
                        strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the ", " left after the last column.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim FilteredColumnMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key)) Then
                            FilteredColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In FilteredColumnMapping
                        strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    strSQL.Remove(strSQL.Length - 2, 2)

                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Shared and computed from the two names, so CreateEntityFromDataReader can use it without
        ''' an instance.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Takes the first six characters of each name. "Velvelor" and "ImportDokuApp" give
                ' "VelvelorImport", so the column alias for PrjNr is "VelvelorImportPrjNr".
                Return Microsoft.VisualBasic.Left(DBName, 6) & Microsoft.VisualBasic.Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "ImportDokuApp"
            End Get
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Clears all three cached statements, so none of them keeps a column list from an earlier
        ''' filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region

#Region "Constructor"

        Public Sub New(pDA As Classes.DataAccess)
            _DA = pDA

            ' Removing before adding keeps the handler attached at most once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region

        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As VelvelorImportDokuApp
            ' Builds the result column names in ordinal order, so a position in this list is also
            ' the reader index for that column.
            Dim lstFieldNames As List(Of String) =
                    (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim idx As Integer
            Dim results As New VelvelorImportDokuApp
            With results
                ' A column that is missing from the result is skipped and leaves the property at
                ' its default. This lets the method read results from a filtered select.
                idx = lstFieldNames.IndexOf(TableAlias & "PrjNr")
                If idx >= 0 Then .PrjNr = Classes.DataAccess.CStr(pDataReader(idx))
                idx = lstFieldNames.IndexOf(TableAlias & "PrjSuchbegriff")
                If idx >= 0 Then .PrjSuchbegriff = Classes.DataAccess.CStr(pDataReader(idx))
                idx = lstFieldNames.IndexOf(TableAlias & "Reparatur")
                If idx >= 0 Then .Reparatur = Classes.DataAccess.CBool(pDataReader(idx))
                idx = lstFieldNames.IndexOf(TableAlias & "FileName")
                If idx >= 0 Then .FileName = Classes.DataAccess.CStr(pDataReader(idx))
                idx = lstFieldNames.IndexOf(TableAlias & "ImportDatum")
                If idx >= 0 Then .ImportDatum = Classes.DataAccess.CDate(pDataReader(idx))
                idx = lstFieldNames.IndexOf(TableAlias & "DokuBezeichnung")
                If idx >= 0 Then .DokuBezeichnung = Classes.DataAccess.CStr(pDataReader(idx))
            End With
            Return results
        End Function

        ''' <summary>
        ''' Applies the same filter and the same keys as SQLInsertString, so each dictionary key
        ''' matches one "@" parameter in the insert text.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As VelvelorImportDokuApp) As Dictionary(Of String, Object)
            Dim results As New Dictionary(Of String, Object)
            With results
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjSuchbegriff") Then .Add("PrjSuchbegriff", pEntity.PrjSuchbegriff)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FileName") Then .Add("FileName", pEntity.FileName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImportDatum") Then .Add("ImportDatum", pEntity.ImportDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokuBezeichnung") Then .Add("DokuBezeichnung", pEntity.DokuBezeichnung)
            End With
            Return results
        End Function

        Public Sub DeleteByImportZeitraum(pdatDatumVon As Date?, pdatDatumBis As Date?, ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""
            Try
                ' When neither bound is given, nothing is deleted and the error message stays
                ' empty.
                If pdatDatumVon.HasValue Or pdatDatumBis.HasValue Then
                    ' "where 1=1" lets each optional condition that follows begin with "and".
                    Dim strsql As String = "delete from " & DA.GetTableName(DBName, TableName) & " where 1=1 "
                    Dim dicParams As New Dictionary(Of String, Object)
                    If pdatDatumVon.HasValue Then
                        ' Uses only the date part, so the lower bound starts at midnight of the
                        ' given day.
                        dicParams.Add("DatumVon", pdatDatumVon.Value.Date)
                        strsql &= "and ImportDatum >= @DatumVon "
                    End If
                    If pdatDatumBis.HasValue Then
                        ' The upper bound moves to midnight of the following day and is compared
                        ' with "<". For a Bis value of some day at 15:30, rows imported at 23:59
                        ' that day still match.
                        dicParams.Add("DatumBis", pdatDatumBis.Value.Date.AddDays(+1))
                        strsql &= "and ImportDatum < @DatumBis"
                    End If
                    DA.DBNonQuery(DBName, strsql, dicParams)
                End If

            Catch ex As Exception
                ' The exception is turned into a message for the caller, and no rows are affected
                ' by the failed statement.
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Shared by the public overloads. It lets a caller append a clause to the cached select
        ''' and supply that clause's parameters.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of VelvelorImportDokuApp)
            Dim results As New List(Of VelvelorImportDokuApp)
            prefstrErrMsg = ""
            Try
                ' pstrAddSQL follows the "from ... as VelvelImport" part, so any conditions in it
                ' must refer to columns through that alias.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' DBSelect calls CreateEntityFromDataReader for each row. OfType keeps only the
                ' VelvelorImportDokuApp items from the returned sequence.
                results =
                    DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of VelvelorImportDokuApp).ToList
            Catch ex As Exception
                ' On failure the method returns the empty list created above, together with the
                ' message.
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return results
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of VelvelorImportDokuApp)
            ' Passes an empty clause and no parameters, so every row of the table is returned.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Sub Insert(pEntity As VelvelorImportDokuApp, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Uses the cached insert text for the current filter. Only the filtered properties
                ' of pEntity are sent, so excluded columns get whatever the database supplies for
                ' them.
                Dim strSQL As String = SQLInsertString
                Dim paramsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, paramsDict)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class

End Namespace
