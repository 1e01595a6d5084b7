' Maps XVelvelorGlobalSicht objects to rows of one table through a DataAccess object. Insert,
' select and update SQL is generated from a shared column map and cached until PropertiesFilter
' changes. Reads append a where clause to the cached select and turn each row into an object with
' CreateEntityFromDataReader, which finds values by the alias prefix the select gave them. Writes
' turn an object into a parameter dictionary whose keys match the @ placeholders, so the column
' map, the filter, the SQL text and the parameters must all use the same names.
Imports System.Text
Imports Common.VB.Data.Entities
Imports Common.VB.Classes
Imports Codex.ErrorHandling
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

''' <summary>
''' Reads, inserts, updates and deletes rows of the Sichten table in the XVELVELORGlobal
''' database. Each call reports failure through prefstrErrMsg instead of throwing. The message
''' is set to an empty string on success.
''' </summary>
Public Class XVelvelorGlobalSichtRepository

	''' <summary>
	''' Set once by the constructor; every statement is sent through it, and it also supplies the
	''' table name used in the generated SQL.
	''' </summary>
	Private _DA As DataAccess
	''' <summary>
	''' Restricts generated SQL and parameters to the listed mapping keys; an empty collection means
	''' all columns. Names that are not keys of DBColumnMapping are ignored. Any change clears the
	''' cached statements through the CollectionChanged handler.
	''' </summary>
	Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)

	''' <summary>
	''' Cached statement text; an empty string means "not built yet", so clearing it forces the
	''' matching property to rebuild on next use.
	''' </summary>
	Private _SQLInsertString As String = ""
	Private _SQLSelectString As String = ""
	Private _SQLUpdateString As String = ""

	Private ReadOnly Property DA As DataAccess
	Get
		Return _DA
	End Get
	End Property

	''' <summary>
	''' Keys are the property and parameter names, values the column names; here each pair is
	''' identical. It is built lazily on first access and shared by all instances, so all
	''' repositories use the same map.
	''' </summary>
	Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
	Get
		If IsNothing(_DBColumnMapping) Then
			_DBColumnMapping = New Dictionary(Of String, String)
			With _DBColumnMapping
				.Add("RecordNr", "RecordNr")
				.Add("FirmenNr", "FirmenNr")
				.Add("Firmenname", "Firmenname")
				.Add("Firmen", "Firmen")
				.Add("SAdres", "SAdres")
				.Add("SArchi", "SArchi")
				.Add("SInter", "SInter")
				.Add("SKunde", "SKunde")
				.Add("SLiefe", "SLiefe")
				.Add("SArtik", "SArtik")
				.Add("SLeist", "SLeist")
				.Add("Projek", "Projek")
				.Add("Repara", "Repara")
				.Add("Nachka", "Nachka")
				.Add("Statis", "Statis")
				.Add("Lagerd", "Lagerd")
				.Add("Mitarb", "Mitarb")
				.Add("Waren", "Waren")
				.Add("BearbeitetWer", "BearbeitetWer")
				.Add("BearbeitetWann", "BearbeitetWann")
				.Add("AngelegtWer", "AngelegtWer")
				.Add("AngelegtWann", "AngelegtWann")
				.Add("AbgleichCloud", "AbgleichCloud")
			End With
		End If
		Return _DBColumnMapping
	End Get
	End Property
	Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

	Public Shared ReadOnly Property DBName As String
	Get
		Return "XVELVELORGlobal"
	End Get
	End Property

	Private ReadOnly Property SQLInsertString As String
	Get
		' Builds only when the cache is empty, so the filter in effect at the first call after a
		' change decides the column list.
		If String.IsNullOrEmpty(_SQLInsertString) Then
			Dim lstrSQL As New StringBuilder
			Dim ldicColumns As New Dictionary(Of String, String)

			For Each kvp In DBColumnMapping
				' Applies the same filter rule that CreateParamsDictFromEntity uses, so every @
				' placeholder has a matching parameter.
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
					ldicColumns.Add(kvp.Key, kvp.Value)
				End If
			Next
			'Spalte 'Recordnummer' aus Insert entfernen
			ldicColumns.Remove("RecordNr")
			'Add statement
			Dim lstrColumnlist As List(Of String) = ldicColumns.Values.ToList
			' Parameter names come from the keys and column names from the values, so renaming a
			' mapping value changes the column without touching the parameter names.
			Dim lstrParamlist As List(Of String) = ldicColumns.Keys.ToList

			lstrSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
			lstrSQL.Append(" ([" & String.Join("], [", lstrColumnlist) & "])")
			' Example: with PropertiesFilter holding RecordNr and FirmenNr, RecordNr is dropped
			' and the result is "insert into <table> ([FirmenNr]) values (@FirmenNr)".
			lstrSQL.Append(" values (@" & String.Join(", @", lstrParamlist) & ")")

			_SQLInsertString = lstrSQL.ToString
		End If
		Return _SQLInsertString
	End Get
	End Property

	Private ReadOnly Property SQLSelectString As String
	Get
		If String.IsNullOrEmpty(_SQLSelectString) Then
			Dim lstrSQL As New StringBuilder
			Dim ldicColumns As New Dictionary(Of String, String)

			For Each kvp In DBColumnMapping
				' RecordNr is kept here (unlike insert and update), so reads return it whenever
				' the filter allows.
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
					ldicColumns.Add(kvp.Key, kvp.Value)
				End If
			Next

			'Add statement
			lstrSQL.Append("select ")
			For Each kvp As KeyValuePair(Of String, String) In ldicColumns
				' Each column is aliased with the TableAlias prefix, so FirmenNr becomes
				' "XVELVESichte.[FirmenNr] as [XVELVESichteFirmenNr]"; CreateEntityFromDataReader
				' looks the value up by that alias.
				lstrSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
			Next
			' Drops the trailing ", " left by the last column.
			lstrSQL.Remove(lstrSQL.Length - 2, 2)
			' The from clause gives the table the same alias that the column references and the
			' callers' where clauses use.
			lstrSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

			_SQLSelectString = lstrSQL.ToString
		End If
		Return _SQLSelectString
	End Get
	End Property

	Private ReadOnly Property SQLUpdateString As String
	Get
		' Holds only the set list; Update appends the where clause on every call, so the cached
		' text stays free of the key condition.
		If String.IsNullOrEmpty(_SQLUpdateString) Then
			Dim lstrSQL As New StringBuilder
			Dim ldicColumns As New Dictionary(Of String, String)

			For Each kvp In DBColumnMapping
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
					ldicColumns.Add(kvp.Key, kvp.Value)
				End If
			Next
			'Spalte 'Recordnummer' aus Update entfernen
			ldicColumns.Remove("RecordNr")
			'Add statement
			lstrSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
			For Each kvp As KeyValuePair(Of String, String) In ldicColumns
				' Example: for FirmenNr this adds "[FirmenNr]=@FirmenNr, ", so the column comes
				' from the mapping value and the parameter from the key.
				lstrSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
			Next
			lstrSQL.Remove(lstrSQL.Length - 2, 2)

			_SQLUpdateString = lstrSQL.ToString
		End If
		Return _SQLUpdateString
	End Get
	End Property

	''' <summary>
	''' GetByFirmenNr and GetByRecordNr also use this prefix to qualify where-clause columns, so it
	''' must match the alias given in the select's from clause.
	''' </summary>
	Friend Shared ReadOnly Property TableAlias As String
	Get
		' Builds the prefix for select column aliases from the first six characters of each
		' name. "XVELVELORGlobal" and "Sichten" give "XWINDASichte", so RecordNr is read back
		' as "XWINDASichteRecordNr".
		Return Left(DBName, 6) & Left(TableName, 6)
	End Get
	End Property

	Public Shared ReadOnly Property TableName As String
	Get
		Return "Sichten"
	End Get
	End Property

#Region "Constructors"
	Public Sub New(pDA As DataAccess)
		_DA = pDA
		' RemoveHandler does nothing when the handler is not attached, so the handler ends up
		' attached exactly once.
		RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
	End Sub
#End Region

#Region "Handler"
	''' <summary>
	''' Clears all three caches on any add, remove, replace or reset, because each statement depends
	''' on the filter.
	''' </summary>
	Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
		_SQLInsertString = String.Empty
		_SQLSelectString = String.Empty
		_SQLUpdateString = String.Empty
	End Sub
#End Region

#Region "Methods"
	''' <summary>
	''' Shared so it can be passed to DBSelect as a row-conversion delegate. A property is set only
	''' when its aliased column is in the result, so columns left out by PropertiesFilter keep the
	''' new object's default values.
	''' </summary>
	Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As XVelvelorGlobalSicht
		Dim lintOrdinal As Integer
		' Collects the column names once so each property lookup is a list search instead of a
		' reader call that would fail on a missing column.
		Dim lstrFieldList As List(Of String) = (From oneIndex In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(oneIndex)).ToList
		Dim lobjResult As New XVelvelorGlobalSicht

		With lobjResult
			' IndexOf compares names exactly, so a column is found only if its alias matches
			' TableAlias plus the property name in the same letter case.
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "RecordNr")
			If lintOrdinal >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "FirmenNr")
			If lintOrdinal >= 0 Then .FirmenNr = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Firmenname")
			If lintOrdinal >= 0 Then .Firmenname = DataAccess.CStr(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Firmen")
			If lintOrdinal >= 0 Then .Firmen = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SAdres")
			If lintOrdinal >= 0 Then .SAdres = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SArchi")
			If lintOrdinal >= 0 Then .SArchi = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SInter")
			If lintOrdinal >= 0 Then .SInter = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SKunde")
			If lintOrdinal >= 0 Then .SKunde = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SLiefe")
			If lintOrdinal >= 0 Then .SLiefe = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SArtik")
			If lintOrdinal >= 0 Then .SArtik = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "SLeist")
			If lintOrdinal >= 0 Then .SLeist = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Projek")
			If lintOrdinal >= 0 Then .Projek = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Repara")
			If lintOrdinal >= 0 Then .Repara = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Nachka")
			If lintOrdinal >= 0 Then .Nachka = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Statis")
			If lintOrdinal >= 0 Then .Statis = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Lagerd")
			If lintOrdinal >= 0 Then .Lagerd = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Mitarb")
			If lintOrdinal >= 0 Then .Mitarb = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "Waren")
			If lintOrdinal >= 0 Then .Waren = DataAccess.CInt(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "BearbeitetWer")
			If lintOrdinal >= 0 Then .BearbeitetWer = DataAccess.CStr(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "BearbeitetWann")
			If lintOrdinal >= 0 Then .BearbeitetWann = DataAccess.CDate(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "AngelegtWer")
			If lintOrdinal >= 0 Then .AngelegtWer = DataAccess.CStr(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "AngelegtWann")
			If lintOrdinal >= 0 Then .AngelegtWann = DataAccess.CDate(pDataReader(lintOrdinal))
			lintOrdinal = lstrFieldList.IndexOf(TableAlias & "AbgleichCloud")
			If lintOrdinal >= 0 Then .AbgleichCloud = DataAccess.CBool(pDataReader(lintOrdinal))
		End With
		Return lobjResult
	End Function

	''' <summary>
	''' Keys must equal the mapping keys because they become the @ parameter names. RecordNr is
	''' included when the filter allows it, and Insert and Update remove or replace it themselves.
	''' </summary>
	Private Function CreateParamsDictFromEntity(pEntity As XVelvelorGlobalSicht) As Dictionary(Of String, Object)
		Dim ldicParams As New Dictionary(Of String, Object)

		With ldicParams
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmenNr") Then .Add("FirmenNr", pEntity.FirmenNr)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Firmenname") Then .Add("Firmenname", pEntity.Firmenname)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Firmen") Then .Add("Firmen", pEntity.Firmen)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SAdres") Then .Add("SAdres", pEntity.SAdres)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SArchi") Then .Add("SArchi", pEntity.SArchi)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SInter") Then .Add("SInter", pEntity.SInter)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SKunde") Then .Add("SKunde", pEntity.SKunde)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SLiefe") Then .Add("SLiefe", pEntity.SLiefe)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SArtik") Then .Add("SArtik", pEntity.SArtik)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SLeist") Then .Add("SLeist", pEntity.SLeist)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projek") Then .Add("Projek", pEntity.Projek)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Repara") Then .Add("Repara", pEntity.Repara)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nachka") Then .Add("Nachka", pEntity.Nachka)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Statis") Then .Add("Statis", pEntity.Statis)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lagerd") Then .Add("Lagerd", pEntity.Lagerd)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mitarb") Then .Add("Mitarb", pEntity.Mitarb)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Waren") Then .Add("Waren", pEntity.Waren)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWer") Then .Add("BearbeitetWer", pEntity.BearbeitetWer)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWann") Then .Add("BearbeitetWann", pEntity.BearbeitetWann)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AbgleichCloud") Then .Add("AbgleichCloud", pEntity.AbgleichCloud)
		End With

		Return ldicParams
	End Function

	Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			' The record number goes in as a parameter, not as text; a number that matches no row
			' causes no error here.
			Dim lstrSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
			Dim ldicParams As New Dictionary(Of String, Object)

			ldicParams.Add("RecordNr", pintRecordNr)

			DA.DBNonQuery(DBName, lstrSQL, ldicParams)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

	Public Function GetByFirmenNr(pintFirmenNr As Integer, ByRef prefstrErrMsg As String) As XVelvelorGlobalSicht
		Dim lobjResult As XVelvelorGlobalSicht = Nothing
		prefstrErrMsg = ""
		Try
			' A value of 0 also matches rows whose FirmenNr is null. For 0 the clause reads "where
			' (XVELVESichte.[FirmenNr] = @FirmenNr or XVELVESichte.[FirmenNr] is null)"; for any
			' other value it reads "where (XVELVESichte.[FirmenNr] = @FirmenNr)".
			Dim lstrSQL As String = "where (" & TableAlias & ".[FirmenNr] = @FirmenNr" & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
			Dim ldicParams As New Dictionary(Of String, Object)
			ldicParams.Add("FirmenNr", pintFirmenNr)
			' GetList reports its own failure through prefstrErrMsg and returns an empty list, so
			' the result is Nothing and the message is set.
			Dim llstItems As List(Of XVelvelorGlobalSicht) = GetList(lstrSQL, ldicParams, prefstrErrMsg)
			' With no order by, the first row is whichever row the database returns first when
			' several share a FirmenNr.
			If llstItems.Count > 0 Then lobjResult = llstItems(0)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
		Return lobjResult
	End Function

	Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As XVelvelorGlobalSicht
		Dim lobjResult As XVelvelorGlobalSicht = Nothing
		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
			Dim ldicParams As New Dictionary(Of String, Object)
			ldicParams.Add("RecordNr", pintRecordNr)
			Dim llstItems As List(Of XVelvelorGlobalSicht) = GetList(lstrSQL, ldicParams, prefstrErrMsg)
			If llstItems.Count > 0 Then lobjResult = llstItems(0)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
		Return lobjResult
	End Function

	''' <summary>
	''' pstrAddSQL is appended after the cached select, so it must start with a clause such as
	''' "where" and use TableAlias for column names. On failure it returns an empty list, not
	''' Nothing.
	''' </summary>
	Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of XVelvelorGlobalSicht)
		Dim lobjResult As New List(Of XVelvelorGlobalSicht)
		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = SQLSelectString & " " & pstrAddSQL
			' DBSelect's result is cast to List(Of Object), and OfType keeps only the
			' XVelvelorGlobalSicht items produced by the row delegate.
			lobjResult = DirectCast(DA.DBSelect(XVelvelorGlobalSichtRepository.DBName, lstrSQL, pdicParams, AddressOf XVelvelorGlobalSichtRepository.CreateEntityFromDataReader), List(Of Object)).OfType(Of XVelvelorGlobalSicht).ToList
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
		Return lobjResult
	End Function

	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of XVelvelorGlobalSicht)
		' An empty suffix and no parameters select every row, limited to the columns that
		' PropertiesFilter allows.
		Return GetList("", Nothing, prefstrErrMsg)
	End Function

	Public Sub Insert(pEntity As XVelvelorGlobalSicht, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = SQLInsertString
			Dim ldicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' The insert SQL has no RecordNr placeholder, so the value is dropped to keep the
			' parameters in step with the statement.
			ldicParams.Remove("RecordNr")

			DA.DBNonQuery(DBName, lstrSQL, ldicParams)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

	Public Sub Update(pEntity As XVelvelorGlobalSicht, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = SQLUpdateString
			' The key condition is added per call, because the cached update string holds only the
			' set list.
			lstrSQL &= " where [RecordNr] = @RecordNr"
			Dim ldicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' This removal keeps the later Add from throwing a duplicate key error when the filter
			' included RecordNr.
			ldicParams.Remove("RecordNr")
			Dim ldicKeys As New Dictionary(Of String, Object)
			ldicParams.ToList.ForEach(Sub(kvp) ldicKeys.Add(kvp.Key, kvp.Value))
			' RecordNr is added even when PropertiesFilter leaves it out, because the where clause
			' always needs @RecordNr to choose the row.
			ldicKeys.Add("RecordNr", pEntity.RecordNr)

			DA.DBNonQuery(DBName, lstrSQL, ldicKeys)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub
#End Region

End Class
