' Maps ArbAufRubrik entities to the Rubriken table of the ArbAuf database through a DataAccess
' instance supplied to the constructor. The insert, select and update SQL texts are built lazily
' from DBColumnMapping, restricted by PropertiesFilter, and cached. When the filter collection
' changes, the handler hooked up in the constructor clears those caches. Reads go through the
' private GetList, which appends a where clause to the cached select and builds entities with
' CreateEntityFromDataReader from the aliased column names. Exceptions are caught and reported
' through the ByRef prefstrErrMsg, which is empty on success, so callers must check it.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes.DataAccess
Imports System.Threading

Namespace Common.VB.Data.Repositories
Public Class ArbAufRubrikRepository
#Region "Private Properties"

	''' <summary>
	''' This comes from the constructor and supplies both the physical table name and the execution
	''' of every statement.
	''' </summary>
	Private _DA As Classes.DataAccess
	Private ReadOnly Property DA() As Classes.DataAccess
		Get
			Return Me._DA
		End Get
	End Property

	''' <summary>
	''' An empty string means the text must be rebuilt. The filter handler resets it to empty.
	''' </summary>
	Private _SQLInsertString As String = ""
	Private ReadOnly Property SQLInsertString() As String
		Get
			' columns and pars for insert
			If String.IsNullOrEmpty(_SQLInsertString) Then
				Dim strSQL As New System.Text.StringBuilder
				Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
				For Each dickvp In DBColumnMapping
					' An empty filter means every mapped property takes part. Otherwise only
					' properties whose names are in the filter are included.
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(dickvp.Key) Then
						dic.Add(dickvp.Key, dickvp.Value)
					End If
				Next
				'Not insert "RecordNr"
				dic.Remove(NameOf(ArbAufRubrik.RecordNr))
				' Values are column names and keys are property names that double as parameter
				' names. Both lists come from one dictionary, so they line up position by
				' position. For example, a filter of Bezeichnung and Farbe gives ([Bezeichnung],
				' [Farbe]) values (@Bezeichnung, @Farbe).
				Dim ColList As List(Of String) = dic.Values.ToList
				Dim ParList As List(Of String) = dic.Keys.ToList

                ' this is the insert statement.
                strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
				strSQL.Append(" ([" & String.Join("], [", ColList) & "])")
				strSQL.Append(" values (@" & String.Join(", @", ParList) & ")")

				_SQLInsertString = strSQL.ToString
			End If
			Return _SQLInsertString
		End Get
	End Property

	Private _SQLSelectString As String = ""
	Private ReadOnly Property SQLSelectString() As String
		Get
			' columns and pars for select
			If String.IsNullOrEmpty(_SQLSelectString) Then
				Dim strSQL As New System.Text.StringBuilder
				Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
				For Each dickvp In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(dickvp.Key) Then
						dic.Add(dickvp.Key, dickvp.Value)
					End If
				Next
				strSQL.Append("select ")
				For Each col In dic
					' Each column is aliased as TableAlias plus property name, for example
					' ArbAufRubrikFarbe. CreateEntityFromDataReader looks up exactly these names.
					strSQL.Append(TableAlias & ".[" & col.Value & "] as [" & TableAlias & col.Key & "], ")
				Next
                ' Remove last comma
                strSQL.Remove(strSQL.Length - 2, 2)

                ' this is the select statement.
                strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

				_SQLSelectString = strSQL.ToString
			End If
			Return _SQLSelectString
		End Get
	End Property

	Private _SQLUpdateString As String = ""
	Private ReadOnly Property SQLUpdateString() As String
		Get
			' pars for update
			If String.IsNullOrEmpty(_SQLUpdateString) Then
				Dim strSQL As New System.Text.StringBuilder
				Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
				For Each dickvp In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(dickvp.Key) Then
						dic.Add(dickvp.Key, dickvp.Value)
					End If
				Next
				' RecordNr is left out of the set list. Update appends it separately as the where
				' key.
				dic.Remove(NameOf(ArbAufRubrik.RecordNr))
                ' this is the update statement.
                strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
				For Each par In dic
					' Each pair produces text like [Farbe]=@Farbe, and the final separator is
					' trimmed afterwards.
					strSQL.Append("[" & par.Value & "]=@" & par.Key & ", ")
				Next
				strSQL.Remove(strSQL.Length - 2, 2)

				_SQLUpdateString = strSQL.ToString
			End If
			Return _SQLUpdateString
		End Get
	End Property


#End Region ' Private Properties

#Region "Properties"

	''' <summary>
	''' This is a shared cache, filled on first access and then used by all instances. It is not
	''' affected by any instance's filter.
	''' </summary>
	Private Shared _DBColumnMapping As System.Collections.Generic.Dictionary(Of String, String) = Nothing
	Public Shared ReadOnly Property DBColumnMapping() As System.Collections.Generic.Dictionary(Of String, String)
		Get
			If IsNothing(_DBColumnMapping) Then
				_DBColumnMapping = New System.Collections.Generic.Dictionary(Of String, String)
				With _DBColumnMapping
					.Add(NameOf(ArbAufRubrik.RecordNr), "RecordNr")
					.Add(NameOf(ArbAufRubrik.ArbAufRubrikGUID), "ArbAufRubrikGUID")
					.Add(NameOf(ArbAufRubrik.Bezeichnung), "Bezeichnung")
					.Add(NameOf(ArbAufRubrik.Farbe), "Farbe")
					.Add(NameOf(ArbAufRubrik.KurzBezeichnung), "KurzBezeichnung")
				End With
			End If
			Return _DBColumnMapping
		End Get
	End Property

	Public Shared ReadOnly Property DBName() As String
		Get
			Return "ArbAuf"
		End Get
	End Property

	''' <summary>
	''' Names here are compared with DBColumnMapping keys, which are property names, not column
	''' names.
	''' </summary>
	Private _PropertiesFilter As New Collections.ObjectModel.ObservableCollection(Of String)
	Public ReadOnly Property PropertiesFilter() As Collections.ObjectModel.ObservableCollection(Of String)
		Get
			Return _PropertiesFilter
		End Get
	End Property

	''' <summary>
	''' The alias is the first six characters of each name, giving "ArbAuf" &amp; "Rubrik" =
	''' "ArbAufRubrik".
	''' </summary>
	Friend Shared ReadOnly Property TableAlias() As String
		Get
			Return Left(DBName, 6) & Left(TableName, 6)
		End Get
	End Property

	Public Shared ReadOnly Property TableName() As String
		Get
			Return "Rubriken"
		End Get
	End Property

#End Region ' Properties

#Region "Public Interface"

	''' <summary>
	''' The DataAccess instance passed here is used for every query.
	''' </summary>
	Public Sub New(ByVal pDA As Classes.DataAccess)
		_DA = pDA

		' ObservableCollection
		RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

	End Sub


	''' <summary>
	''' erzeugt ein Entity-Objekt aus einer Datenzeile
	''' </summary>
	''' <param name="pDataReader"></param>
	''' <returns></returns>
	Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As ArbAufRubrik
		' This collects the result's column names so each property can be located by alias. A
		' property whose alias is missing, for example because the filter excluded it, keeps its
		' default value.
		Dim DBColList As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
		Dim entity As New ArbAufRubrik
		Dim pos As Integer
		With entity
			pos = DBColList.IndexOf(TableAlias & NameOf(ArbAufRubrik.RecordNr))
			If pos >= 0 Then .RecordNr = Classes.DataAccess.CInt(pDataReader(pos))
			pos = DBColList.IndexOf(TableAlias & NameOf(ArbAufRubrik.ArbAufRubrikGUID))
			If pos >= 0 Then .ArbAufRubrikGUID = Classes.DataAccess.CStr(pDataReader(pos))
			pos = DBColList.IndexOf(TableAlias & NameOf(ArbAufRubrik.Bezeichnung))
			If pos >= 0 Then .Bezeichnung = Classes.DataAccess.CStr(pDataReader(pos))
			pos = DBColList.IndexOf(TableAlias & NameOf(ArbAufRubrik.Farbe))
			If pos >= 0 Then .Farbe = Classes.DataAccess.CStr(pDataReader(pos))
			pos = DBColList.IndexOf(TableAlias & NameOf(ArbAufRubrik.KurzBezeichnung))
			If pos >= 0 Then .KurzBezeichnung = Classes.DataAccess.CStr(pDataReader(pos))
		End With
		Return entity
	End Function

	''' <summary>
	''' Keys are property names that match the @ parameter names in the cached SQL. The same filter
	''' test is applied here, so parameters and SQL cover the same properties.
	''' </summary>
	Private Function CreateParamsDictFromEntity(ByVal pEntity As ArbAufRubrik) As Dictionary(Of String, Object)
		Dim params As New Dictionary(Of String, Object)
		With params
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.RecordNr)) Then .Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.ArbAufRubrikGUID)) Then .Add(NameOf(pEntity.ArbAufRubrikGUID), pEntity.ArbAufRubrikGUID)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Bezeichnung)) Then .Add(NameOf(pEntity.Bezeichnung), pEntity.Bezeichnung)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Farbe)) Then .Add(NameOf(pEntity.Farbe), pEntity.Farbe)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.KurzBezeichnung)) Then .Add(NameOf(pEntity.KurzBezeichnung), pEntity.KurzBezeichnung)

		End With
		Return params
	End Function

	''' <summary>
	''' This ignores PropertiesFilter and deletes by RecordNr alone. Failures leave the message set
	''' and are not rethrown.
	''' </summary>
	Public Sub Delete(ByVal pintRecordNr As Integer,
										ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim strSQl As String
			strSQl = "delete from " & DA.GetTableName(DBName, TableName) & " where [" & NameOf(ArbAufRubrik.RecordNr) & "] = @" & NameOf(ArbAufRubrik.RecordNr)
			Dim params As New Dictionary(Of String, Object)
			params.Add(NameOf(ArbAufRubrik.RecordNr), pintRecordNr)
			DA.DBNonQuery(DBName, strSQl, params)

		Catch ex As Exception
			prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

	Public Function GetByArbAufRubrikGUID(ByVal pstrArbAufRubrikGUID As String,
																				ByRef prefstrErrMsg As String) As ArbAufRubrik
		Dim res As ArbAufRubrik = Nothing
		prefstrErrMsg = ""
		Try
			' A null or empty GUID also matches rows whose GUID column is null. For example, ""
			' produces where (ArbAufRubrik.[ArbAufRubrikGUID] = @ArbAufRubrikGUID or
			' ArbAufRubrik.[ArbAufRubrikGUID] is null).
			Dim strSQL As String = "where " &
															"(" & TableAlias & ".[" & NameOf(ArbAufRubrik.ArbAufRubrikGUID) & "] = @" & NameOf(ArbAufRubrik.ArbAufRubrikGUID) &
																If(String.IsNullOrEmpty(pstrArbAufRubrikGUID), " or " & TableAlias & ".[" & NameOf(ArbAufRubrik.ArbAufRubrikGUID) & "] is null)", ")")
			Dim params As New Dictionary(Of String, Object)
			params.Add(NameOf(ArbAufRubrik.ArbAufRubrikGUID), pstrArbAufRubrikGUID)

			' On failure, GetList sets the message and returns an empty list, so the Count check
			' still works. With several matches, the first row is returned, and since no order is
			' given, which row that is depends on the database.
			Dim lst = GetList(strSQL, params, prefstrErrMsg)
			If lst.Count > 0 Then
				res = lst(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
		Return res
	End Function

	Public Function GetByRecordNr(ByVal pintRecordNr As Integer,
																ByRef prefstrErrMsg As String) As ArbAufRubrik
		Dim res As ArbAufRubrik = Nothing
		prefstrErrMsg = ""
		Try
			Dim strSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
			Dim params As New Dictionary(Of String, Object)
			params.Add(NameOf(ArbAufRubrik.RecordNr), pintRecordNr)

			' RecordNr is expected to identify one row, so only the first result is used.
			Dim lst = GetList(strSQL, params, prefstrErrMsg)
			If lst.Count > 0 Then
				res = lst(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
		Return res
	End Function

	''' <summary>
	''' The added SQL is appended after a space to the cached select. This means it must start with
	''' a clause such as "where".
	''' </summary>
	Private Function GetList(ByVal pstrAddSQL As String,
																				ByVal pdicParams As Dictionary(Of String, Object),
																				ByRef prefstrErrMsg As String) As List(Of ArbAufRubrik)
		Dim lst As New List(Of ArbAufRubrik)
		prefstrErrMsg = ""
		Try
			Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
			' A fresh CancellationToken cannot be cancelled. The DBSelect result is cast to
			' List(Of Object) and filtered down to ArbAufRubrik items.
			lst = CType(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, New CancellationToken), List(Of Object)).OfType(Of ArbAufRubrik).ToList

		Catch ex As Exception
			prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
		Return lst
	End Function

	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArbAufRubrik)
		' Empty added SQL and Nothing parameters select every row.
		Return GetList("", Nothing, prefstrErrMsg)
	End Function

	Public Sub Insert(ByVal pEntity As ArbAufRubrik,
										ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim strSQL As String = SQLInsertString
			Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' RecordNr is dropped so the parameters match the insert text, which omits that
			' column.
			params.Remove(NameOf(ArbAufRubrik.RecordNr))
			DA.DBNonQuery(DBName, strSQL, params)

		Catch ex As Exception
			prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

	Public Sub Update(ByVal pEntity As ArbAufRubrik,
										ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim strSQL As String = SQLUpdateString
			' The where clause is appended on each call rather than cached, because the cached
			' update text contains only the set list.
			strSQL &= " where [" & NameOf(ArbAufRubrik.RecordNr) & "] = @" & NameOf(ArbAufRubrik.RecordNr)
			Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			params.Remove(NameOf(ArbAufRubrik.RecordNr))
			Dim params2 As New Dictionary(Of String, Object)
			params.ToList.ForEach(Sub(kvp) params2.Add(kvp.Key, kvp.Value))
			' RecordNr is always supplied here, even when the filter excludes it, because the
			' where clause needs it.
			params2.Add(NameOf(ArbAufRubrik.RecordNr), pEntity.RecordNr)
			DA.DBNonQuery(DBName, strSQL, params2)

		Catch ex As Exception
			prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub


#End Region ' Public Interface

#Region "Events"

	''' <summary>
	''' Clearing all three texts forces the next access to rebuild them with the new filter.
	''' Otherwise, stale SQL would disagree with the filtered parameters.
	''' </summary>
	Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
		_SQLInsertString = String.Empty
		_SQLSelectString = String.Empty
		_SQLUpdateString = String.Empty
	End Sub

#End Region ' Events


End Class
End Namespace
