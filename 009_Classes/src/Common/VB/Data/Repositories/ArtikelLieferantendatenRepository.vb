' Reads and writes supplier rows for articles in the Lieferantendaten table of the SArtik database
' through DataAccess, building its SQL from a shared map of property names to columns.
' PropertiesFilter narrows every statement and every parameter set to the listed properties, and
' an empty filter means all of them. The insert, select and update texts are built on first use
' and cached, and any change to the filter clears those caches. Select results pass through
' CreateEntityFromDataReader, which reads columns by their alias-prefixed names. Public methods
' report failure through a ByRef message instead of throwing.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories


#Region "ArtikelLieferantendatenRepository"

	Public Class ArtikelLieferantendatenRepository

#Region "Private fields"

		Private _DA As DataAccess
		''' <summary>
		''' Holds property names (keys of DBColumnMapping). An empty collection selects every mapped
		''' property, so adding the first name shrinks every statement to just the listed ones.
		''' </summary>
		Private _PropertiesFilter As New ObservableCollection(Of String)
		''' <summary>
		''' An empty value marks a cached statement as not yet built. The getters below fill these
		''' fields, and the filter's CollectionChanged handler resets them.
		''' </summary>
		Private _SQLInsertString As String = ""
		Private _SQLSelectString As String = ""
		Private _SQLUpdateString As String = ""
		''' <summary>
		''' Shared by all instances. Keys are entity property names, also used as parameter names
		''' and alias suffixes, and values are database column names. Every pair here is identical,
		''' but the builders read keys and values separately.
		''' </summary>
		Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region ' Private fields

#Region "Properties"

		Private ReadOnly Property DA As DataAccess
			Get
				Return _DA
			End Get
		End Property

		Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
			Get
				' Built once on first access and then returned as the same instance.
				If IsNothing(_DBColumnMapping) Then
					_DBColumnMapping = New Dictionary(Of String, String)
					With _DBColumnMapping
						.Add("ArtikelNr", "ArtikelNr")
						.Add("Zeile", "Zeile")
						.Add("LieferantenNr", "LieferantenNr")
						.Add("LieferantName", "LieferantName")
						.Add("BestellNr", "BestellNr")
						.Add("Rabattgruppe", "Rabattgruppe")
						.Add("Rabatt", "Rabatt")
						.Add("NettoEK", "NettoEK")
						.Add("Änderung", "Änderung")
						.Add("Bemerkung", "Bemerkung")
						.Add("StandardLieferant", "StandardLieferant")
					End With
				End If
				Return _DBColumnMapping
			End Get
		End Property

		Public Shared ReadOnly Property DBName As String
			Get
				Return "SArtik"
			End Get
		End Property

		Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
			Get
				Return _PropertiesFilter
			End Get
		End Property

		Private ReadOnly Property SQLInsertString As String
			Get
				Dim sb As StringBuilder
				Dim dicColumns As Dictionary(Of String, String)
				Dim lstColumnNames As List(Of String)
				Dim lstParamNames As List(Of String)
				' Example with the filter holding "ArtikelNr" and "Zeile": the result is insert
				' into <table> ([ArtikelNr], [Zeile]) values (@ArtikelNr, @Zeile). Column names
				' come from the map's values and parameter names from its keys.
				If String.IsNullOrEmpty(_SQLInsertString) Then
					sb = New StringBuilder
					dicColumns = New Dictionary(Of String, String)
					For Each kvpColumn As KeyValuePair(Of String, String) In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumn.Key) Then
							dicColumns.Add(kvpColumn.Key, kvpColumn.Value)
						End If
					Next
					lstColumnNames = dicColumns.Values.ToList()
					lstParamNames = dicColumns.Keys.ToList()
					sb.Append("insert into " & DA.GetTableName(DBName, TableName))
					sb.Append(" ([" & String.Join("], [", lstColumnNames) & "])")
					sb.Append(" values (@" & String.Join(", @", lstParamNames) & ")")
					_SQLInsertString = sb.ToString()
				End If
				Return _SQLInsertString
			End Get
		End Property

		Private ReadOnly Property SQLSelectString As String
			Get
				Dim sb As StringBuilder
				Dim dicColumns As Dictionary(Of String, String)
				Dim kvpMapping As KeyValuePair(Of String, String)
				If String.IsNullOrEmpty(_SQLSelectString) Then
					sb = New StringBuilder
					dicColumns = New Dictionary(Of String, String)
					For Each kvpMapping In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpMapping.Key) Then
							dicColumns.Add(kvpMapping.Key, kvpMapping.Value)
						End If
					Next
					sb.Append("select ")
					For Each kvpColumn As KeyValuePair(Of String, String) In dicColumns
						' Each column gets the alias plus the property name, for example
						' SArtikLiefer.[Rabatt] as [SArtikLieferRabatt], which is the name
						' CreateEntityFromDataReader looks for.
						sb.Append(TableAlias & ".[" & kvpColumn.Value & "] as [" & TableAlias & kvpColumn.Key & "], ")
					Next
					' Drops the trailing ", " left by the last column.
					sb.Remove(sb.Length - 2, 2)
					sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
					_SQLSelectString = sb.ToString()
				End If
				Return _SQLSelectString
			End Get
		End Property

		Private ReadOnly Property SQLUpdateString As String
			Get
				Dim sb As StringBuilder
				Dim dicColumns As Dictionary(Of String, String)
				Dim kvpMapping As KeyValuePair(Of String, String)
				If String.IsNullOrEmpty(_SQLUpdateString) Then
					sb = New StringBuilder
					dicColumns = New Dictionary(Of String, String)
					For Each kvpMapping In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpMapping.Key) Then
							dicColumns.Add(kvpMapping.Key, kvpMapping.Value)
						End If
					Next
					' The text ends after the SET list with no WHERE clause, and Update appends
					' the key condition each time it runs.
					sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
					For Each kvpColumn As KeyValuePair(Of String, String) In dicColumns
						sb.Append("[" & kvpColumn.Value & "]=@" & kvpColumn.Key & ", ")
					Next
					sb.Remove(sb.Length - 2, 2)
					_SQLUpdateString = sb.ToString()
				End If
				Return _SQLUpdateString
			End Get
		End Property

		Friend Shared ReadOnly Property TableAlias As String
			Get
				' Takes the first six characters of each name: "SArtik" plus "Liefer" gives the
				' alias "SArtikLiefer".
				Return Left(DBName, 6) & Left(TableName, 6)
			End Get
		End Property

		Public Shared ReadOnly Property TableName As String
			Get
				Return "Lieferantendaten"
			End Get
		End Property

#End Region ' Properties

#Region "Event handlers"

		Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
			' Clearing all three caches makes the next access rebuild each statement with the
			' current filter.
			_SQLInsertString = String.Empty
			_SQLSelectString = String.Empty
			_SQLUpdateString = String.Empty
		End Sub

#End Region ' Event handlers

#Region "Constructor"

		Public Sub New(pDA As DataAccess)
			_DA = pDA
			' Removing before adding means the handler is attached exactly once.
			RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
			AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		End Sub

#End Region ' Constructor

#Region "Methods"

		Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ArtikelLieferantendaten
			' Builds the reader's column names by mapping each index from 0 to FieldCount - 1 to
			' GetName. A column that is not found leaves the entity's default value, so results
			' from a filtered select still load.
			Dim lstFieldNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList()
			Dim intIndex As Integer
			Dim entity As New ArtikelLieferantendaten
			With entity
				intIndex = lstFieldNames.IndexOf(TableAlias & "ArtikelNr")
				If intIndex >= 0 Then
					.ArtikelNr = DataAccess.CStr(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "Zeile")
				If intIndex >= 0 Then
					.Zeile = DataAccess.CInt(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "LieferantenNr")
				If intIndex >= 0 Then
					.LieferantenNr = DataAccess.CStr(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "LieferantName")
				If intIndex >= 0 Then
					.LieferantName = DataAccess.CStr(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "BestellNr")
				If intIndex >= 0 Then
					.BestellNr = DataAccess.CStr(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "Rabattgruppe")
				If intIndex >= 0 Then
					.Rabattgruppe = DataAccess.CStr(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "Rabatt")
				If intIndex >= 0 Then
					.Rabatt = DataAccess.CDbl(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "NettoEK")
				If intIndex >= 0 Then
					.NettoEK = DataAccess.CDbl(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "Änderung")
				If intIndex >= 0 Then
					.Änderung = DataAccess.CDate(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "Bemerkung")
				If intIndex >= 0 Then
					.Bemerkung = DataAccess.CStr(pDataReader(intIndex))
				End If
				intIndex = lstFieldNames.IndexOf(TableAlias & "StandardLieferant")
				If intIndex >= 0 Then
					.StandardLieferant = DataAccess.CBool(pDataReader(intIndex))
				End If
			End With
			Return entity
		End Function

		Private Function CreateParamsDictFromEntity(pEntity As ArtikelLieferantendaten) As Dictionary(Of String, Object)
			Dim dicParams As New Dictionary(Of String, Object)
			With dicParams
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtikelNr") Then
					.Add("ArtikelNr", pEntity.ArtikelNr)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Zeile") Then
					.Add("Zeile", pEntity.Zeile)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantenNr") Then
					.Add("LieferantenNr", pEntity.LieferantenNr)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantName") Then
					.Add("LieferantName", pEntity.LieferantName)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BestellNr") Then
					.Add("BestellNr", pEntity.BestellNr)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabattgruppe") Then
					.Add("Rabattgruppe", pEntity.Rabattgruppe)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then
					.Add("Rabatt", pEntity.Rabatt)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NettoEK") Then
					.Add("NettoEK", pEntity.NettoEK)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Änderung") Then
					.Add("Änderung", pEntity.Änderung)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then
					.Add("Bemerkung", pEntity.Bemerkung)
				End If
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StandardLieferant") Then
					.Add("StandardLieferant", pEntity.StandardLieferant)
				End If
			End With
			Return dicParams
		End Function

		Public Sub Delete(pstrArtikelNr As String, pstrLieferantenNr As String, ByRef prefstrErrMsg As String)
			' Every public method clears the message first. An exception is caught and turned into
			' text through ErrorHelper, so callers must check the message rather than catch
			' exceptions.
			prefstrErrMsg = ""
			Try
				' When a key is Nothing or "", the condition also matches NULL, for example
				' ([ArtikelNr] = @ArtikelNr or [ArtikelNr] is null). A filled key matches only
				' equal values.
				Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([ArtikelNr] = @ArtikelNr" & If(String.IsNullOrEmpty(pstrArtikelNr), " or [ArtikelNr] is null)", ")")
				strSQL = strSQL & " and ([LieferantenNr] = @LieferantenNr" & If(String.IsNullOrEmpty(pstrLieferantenNr), " or [LieferantenNr] is null)", ")")
				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("ArtikelNr", pstrArtikelNr)
				dicParams.Add("LieferantenNr", pstrLieferantenNr)
				DA.DBNonQuery(DBName, strSQL, dicParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		Public Function GetByArtikelNrLieferantenNr(pstrArtikelNr As String, pstrLieferantenNr As String, ByRef prefstrErrMsg As String) As ArtikelLieferantendaten
			Dim entity As ArtikelLieferantendaten = Nothing
			prefstrErrMsg = ""
			Try
				' The columns are qualified with TableAlias because this clause follows the
				' aliased FROM of SQLSelectString.
				Dim strAddSQL As String = "where (" & TableAlias & ".[ArtikelNr] = @ArtikelNr" & If(String.IsNullOrEmpty(pstrArtikelNr), " or " & TableAlias & ".[ArtikelNr] is null)", ")")
				strAddSQL = strAddSQL & " and (" & TableAlias & ".[LieferantenNr] = @LieferantenNr" & If(String.IsNullOrEmpty(pstrLieferantenNr), " or " & TableAlias & ".[LieferantenNr] is null)", ")")
				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("ArtikelNr", pstrArtikelNr)
				dicParams.Add("LieferantenNr", pstrLieferantenNr)
				Dim lstEntities As List(Of ArtikelLieferantendaten) = GetList(strAddSQL, dicParams, prefstrErrMsg)
				' Only the first matching row is returned. The result stays Nothing when nothing
				' matches or an error occurs.
				If lstEntities.Count > 0 Then
					entity = lstEntities(0)
				End If
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
			Return entity
		End Function

		Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ArtikelLieferantendaten)
			Dim lstEntities As New List(Of ArtikelLieferantendaten)
			prefstrErrMsg = ""
			Try
				' The extra clause is placed after the FROM part, so an empty string selects all
				' rows.
				Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
				' DBSelect calls CreateEntityFromDataReader for each row, and OfType keeps only
				' ArtikelLieferantendaten results.
				lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of ArtikelLieferantendaten)().ToList()
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
			Return lstEntities
		End Function

		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArtikelLieferantendaten)
			' Passes no condition and no parameters, so every row is returned.
			Return GetList("", Nothing, prefstrErrMsg)
		End Function

		Public Sub Insert(pEntity As ArtikelLieferantendaten, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""
			Try
				Dim strSQL As String = SQLInsertString
				Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
				DA.DBNonQuery(DBName, strSQL, dicParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		Public Sub Update(pEntity As ArtikelLieferantendaten, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""
			Try
				Dim strSQL As String = SQLUpdateString
				' The key values come from the entity itself. The parameter set contains every
				' filtered property, so @ArtikelNr and @LieferantenNr serve both the SET list and
				' this condition.
				strSQL = strSQL & " where ([ArtikelNr] = @ArtikelNr" & If(String.IsNullOrEmpty(pEntity.ArtikelNr), " or [ArtikelNr] is null)", ")")
				strSQL = strSQL & " and ([LieferantenNr] = @LieferantenNr" & If(String.IsNullOrEmpty(pEntity.LieferantenNr), " or [LieferantenNr] is null)", ")")
				Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
				DA.DBNonQuery(DBName, strSQL, dicParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		Public Function GetListByLieferantenNr(pstrLieferantenNr As String, ByRef prefstrErrMsg As String) As List(Of ArtikelLieferantendaten)
			Dim lstEntities As List(Of ArtikelLieferantendaten) = Nothing
			prefstrErrMsg = ""
			Try
				' Uses the same NULL matching as the other key lookups, this time on the supplier
				' number alone, and returns every matching row.
				Dim strAddSQL As String = "where (" & TableAlias & ".[LieferantenNr] = @LieferantenNr" & If(String.IsNullOrEmpty(pstrLieferantenNr), " or " & TableAlias & ".[LieferantenNr] is null)", ")")
				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("LieferantenNr", pstrLieferantenNr)
				lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
			Return lstEntities
		End Function

#End Region ' Methods

	End Class

#End Region ' ArtikelLieferantendatenRepository

End Namespace ' Common.VB.Data.Repositories
