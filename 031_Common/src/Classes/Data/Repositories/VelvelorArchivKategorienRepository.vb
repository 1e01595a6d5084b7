' Reads and writes rows of the ArchivKategorien table in the Velvelor database through the
' DataAccess object passed to the constructor. Entities become named parameters on the way in, and
' rows become entities on the way out. Insert, select and update statements are built from
' DBColumnMapping, limited to PropertiesFilter when it is not empty, and cached until the filter
' changes. Selects alias each column as TableAlias plus the property name, and
' CreateEntityFromDataReader maps rows back by those aliases. Rows are identified by the pair
' Bezeichnung and Reihenfolge, and public methods catch exceptions and report them through the
' ByRef message.
Namespace Classes.Data.Repositories
Public Class VelvelorArchivKategorienRepository

#Region "Variable declarations"

	''' <summary>
	''' Set once in the constructor; it resolves table names and runs every statement.
	''' </summary>
	Private _DA As Common.VB.Classes.DataAccess

#End Region

#Region "Properties"

	Private ReadOnly Property DA As Common.VB.Classes.DataAccess
		Get
			Return _DA
		End Get
	End Property

	''' <summary>
	''' Key is the entity property and SQL parameter name, value is the database column; here both
	''' are the same for every entry. It is shared by all instances and built on first access.
	''' </summary>
	Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
	Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
		Get
			If IsNothing(_DBColumnMapping) Then
				_DBColumnMapping = New Dictionary(Of String, String)

				With _DBColumnMapping
					.Add("Bezeichnung", "Bezeichnung")
					.Add("IconPath", "IconPath")
					.Add("Reihenfolge", "Reihenfolge")
					.Add("Typ", "Typ")
					.Add("KategorieNr", "KategorieNr")
					.Add("Ausblenden", "Ausblenden")
					.Add("Dateiordner", "Dateiordner")
					.Add("SortierungBarcodeDrucken", "SortierungBarcodeDrucken")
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

	''' <summary>
	''' An empty filter means all mapped columns. Names not found in DBColumnMapping are ignored
	''' when the SQL is built.
	''' </summary>
	Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
	Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
		Get
			Return _PropertiesFilter
		End Get
	End Property

	Private _SQLInsertString As String = ""
	Private ReadOnly Property SQLInsertString As String
		Get
			' Built once per filter state; the CollectionChanged handler empties the cache so the
			' next access rebuilds it.
			If String.IsNullOrEmpty(_SQLInsertString) Then
				Dim strSQL As New System.Text.StringBuilder
				Dim rDictMapping As New Dictionary(Of String, String)

				For Each pair In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
						rDictMapping.Add(pair.Key, pair.Value)
					End If
				Next

				Dim rlstDBColumns As List(Of String) = rDictMapping.Values.ToList
				Dim rlstDBAliases As List(Of String) = rDictMapping.Keys.ToList

				' insert ...
				strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
				' Columns and placeholders come from the same dictionary, so their order matches.
				' With the filter {"Typ", "KategorieNr"} this gives "insert into <table> ([Typ],
				' [KategorieNr]) values (@Typ, @KategorieNr)".
				strSQL.Append(" ([" & String.Join("], [", rlstDBColumns) & "])")
				strSQL.Append(" values (@" & String.Join(", @", rlstDBAliases) & ")")

				_SQLInsertString = strSQL.ToString
			End If

			Return _SQLInsertString
		End Get
	End Property

	Private _SQLSelectString As String = ""
	Private ReadOnly Property SQLSelectString As String
		Get
			If String.IsNullOrEmpty(_SQLSelectString) Then
				Dim strSQL As New System.Text.StringBuilder
				Dim rDictMapping As New Dictionary(Of String, String)

				For Each pair In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
						rDictMapping.Add(pair.Key, pair.Value)
					End If
				Next

				strSQL.Append("select ")
				For Each pair In rDictMapping
					' Each column is aliased as TableAlias plus key, e.g.
					' "VelvelorArchivBezeichnung". CreateEntityFromDataReader looks values up by
					' exactly these names.
					strSQL.Append(TableAlias & ".[" & pair.Value & "] as [" & TableAlias & pair.Key & "], ")
				Next
				' Strips the trailing ", " left after the last column.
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
			' Holds only the set clause; Update appends the key condition for each call.
			If String.IsNullOrEmpty(_SQLUpdateString) Then
				Dim strSQL As New System.Text.StringBuilder
				Dim rDictMapping As New Dictionary(Of String, String)

				For Each pair In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
						rDictMapping.Add(pair.Key, pair.Value)
					End If
				Next

				' update ...
				strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
				For Each pair In rDictMapping
					strSQL.Append("[" & pair.Value & "]=@" & pair.Key & ", ")
				Next
				strSQL.Remove(strSQL.Length - 2, 2)

				_SQLUpdateString = strSQL.ToString
			End If

			Return _SQLUpdateString
		End Get
	End Property

	''' <summary>
	''' Combines the first six characters of each name: "Velvelor" &amp; "Archiv" gives
	''' "VelvelorArchiv".
	''' </summary>
	Friend Shared ReadOnly Property TableAlias As String
		Get
			' Left returns at most six characters, so "Velvelor" and "ArchivKategorien" give the
			' alias "VelvelArchiv". A select column is therefore named, for example,
			' "VelvelArchivBezeichnung".
			Return Left(DBName, 6) & Left(TableName, 6)
		End Get
	End Property

	Public Shared ReadOnly Property TableName As String
		Get
			Return "ArchivKategorien"
		End Get
	End Property

#End Region

#Region "Event methods"

	''' <summary>
	''' Any add, remove or replace in the filter clears all three cached statements, so the next
	''' insert, select or update reflects the new column set.
	''' </summary>
	Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
		_SQLInsertString = String.Empty
		_SQLSelectString = String.Empty
		_SQLUpdateString = String.Empty
	End Sub

#End Region

#Region "Constructor"

	Public Sub New(pDA As Common.VB.Classes.DataAccess)
		_DA = pDA

		' Removing before adding keeps at most one subscription of this handler.
		RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
	End Sub

#End Region

#Region "Methods"

	Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.VelvelorArchivKategorien
		' Result column names are collected so each property is set only when its aliased column
		' is present. A query that returns fewer columns leaves the other properties at the
		' entity's defaults.
		Dim rlstDBColumns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList

		Dim rintIndex As Integer
		Dim rEntity As New Entities.VelvelorArchivKategorien
		With rEntity
			rintIndex = rlstDBColumns.IndexOf(TableAlias & "Bezeichnung")
			If rintIndex >= 0 Then
				.Bezeichnung = Common.VB.Classes.DataAccess.CStr(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "IconPath")
			If rintIndex >= 0 Then
				.IconPath = Common.VB.Classes.DataAccess.CStr(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "Reihenfolge")
			If rintIndex >= 0 Then
				.Reihenfolge = Common.VB.Classes.DataAccess.CInt(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "Typ")
			If rintIndex >= 0 Then
				.Typ = Common.VB.Classes.DataAccess.CStr(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "KategorieNr")
			If rintIndex >= 0 Then
				.KategorieNr = Common.VB.Classes.DataAccess.CStr(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "Ausblenden")
			If rintIndex >= 0 Then
				.Ausblenden = Common.VB.Classes.DataAccess.CBool(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "Dateiordner")
			If rintIndex >= 0 Then
				.Dateiordner = Common.VB.Classes.DataAccess.CStr(pDataReader(rintIndex))
			End If

			rintIndex = rlstDBColumns.IndexOf(TableAlias & "SortierungBarcodeDrucken")
			If rintIndex >= 0 Then
				.SortierungBarcodeDrucken = Common.VB.Classes.DataAccess.CInt(pDataReader(rintIndex))
			End If

		End With

		Return rEntity
	End Function

	''' <summary>
	''' Uses the same filter as the cached SQL, so the parameter names match the placeholders in the
	''' insert and update statements.
	''' </summary>
	Private Function CreateParamsDictFromEntity(pEntity As Entities.VelvelorArchivKategorien) As Dictionary(Of String, Object)
		Dim rdictParams As New Dictionary(Of String, Object)
		With rdictParams
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then
				.Add("Bezeichnung", pEntity.Bezeichnung)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IconPath") Then
				.Add("IconPath", pEntity.IconPath)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reihenfolge") Then
				.Add("Reihenfolge", pEntity.Reihenfolge)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Typ") Then
				.Add("Typ", pEntity.Typ)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KategorieNr") Then
				.Add("KategorieNr", pEntity.KategorieNr)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ausblenden") Then
				.Add("Ausblenden", pEntity.Ausblenden)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dateiordner") Then
				.Add("Dateiordner", pEntity.Dateiordner)
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SortierungBarcodeDrucken") Then
				.Add("SortierungBarcodeDrucken", pEntity.SortierungBarcodeDrucken)
			End If
		End With
		Return rdictParams
	End Function

	Public Sub Delete(pstrBezeichnung As String, pintReihenfolge As Integer, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try
			' A null or empty Bezeichnung also matches rows where the column is NULL.
			Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([Bezeichnung] = @Bezeichnung" & If(String.IsNullOrEmpty(pstrBezeichnung), " or [Bezeichnung] is null)", ")")
			' For an Integer, Nothing equals 0. Reihenfolge 0 therefore also deletes rows whose
			' Reihenfolge is NULL.
			strSQL &= " and ([Reihenfolge] = @Reihenfolge" & If(pintReihenfolge = Nothing, " or [Reihenfolge] is null)", ")")

			Dim rdictParams As New Dictionary(Of String, Object) From {
				{"Bezeichnung", pstrBezeichnung},
				{"Reihenfolge", pintReihenfolge}
			}

			DA.DBNonQuery(DBName, strSQL, rdictParams)

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

	Public Function GetByBezeichnungReihenfolge(pstrBezeichnung As String, pintReihenfolge As Integer, ByRef prefstrErrMsg As String) As Entities.VelvelorArchivKategorien
		Dim rEntity As Entities.VelvelorArchivKategorien = Nothing
		prefstrErrMsg = ""

		Try
			' Columns are qualified with TableAlias because the select names the table with that
			' alias. The same null and zero handling applies as in Delete.
			Dim strSQL As String = "where (" & TableAlias & ".[Bezeichnung] = @Bezeichnung" & If(String.IsNullOrEmpty(pstrBezeichnung), " or " & TableAlias & ".[Bezeichnung] is null)", ")")
			strSQL &= " and (" & TableAlias & ".[Reihenfolge] = @Reihenfolge" & If(pintReihenfolge = Nothing, " or " & TableAlias & ".[Reihenfolge] is null)", ")")

			Dim rdictParams As New Dictionary(Of String, Object) From {
				{"Bezeichnung", pstrBezeichnung},
				{"Reihenfolge", pintReihenfolge}
			}

			' On failure GetList sets the message and returns an empty list, so the Count check
			' below still runs.
			Dim rlstVelvelorArchivKategorien As List(Of Entities.VelvelorArchivKategorien) = GetList(strSQL, rdictParams, prefstrErrMsg)

			If rlstVelvelorArchivKategorien.Count > 0 Then
				' Only the first row is returned when several share the key; the result stays
				' Nothing when none match.
				rEntity = rlstVelvelorArchivKategorien(0)
			End If

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return rEntity
	End Function

	Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorArchivKategorien)
		Dim rlstVelvelorArchivKategorien As New List(Of Entities.VelvelorArchivKategorien)
		prefstrErrMsg = ""

		Try
			' pstrAddSQL follows "from <table> as <alias>", so it must be a clause such as a where
			' that refers to the alias.
			Dim strSQL As String = SQLSelectString & " " & pstrAddSQL

			' The shared CreateEntityFromDataReader is passed as the row mapper, and OfType keeps
			' only entity objects from the result.
			rlstVelvelorArchivKategorien = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.VelvelorArchivKategorien).ToList

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return rlstVelvelorArchivKategorien
	End Function

	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorArchivKategorien)
		' An empty clause and no parameters select the whole table.
		Return GetList("", Nothing, prefstrErrMsg)
	End Function

	Public Function GetListByKategorieEigene(ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorArchivKategorien)
		Dim rlstVelvelorArchivKategorien As New List(Of Entities.VelvelorArchivKategorien)
		prefstrErrMsg = ""

		Try
			' Selects categories whose KategorieNr starts with "E". The pattern is a literal, so
			' the parameter dictionary stays empty.
			Dim strSQL As String = "where (" & TableAlias & ".[KategorieNr] like 'E%')"

			Dim rdictParams As New Dictionary(Of String, Object)

			rlstVelvelorArchivKategorien = GetList(strSQL, rdictParams, prefstrErrMsg)

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return rlstVelvelorArchivKategorien
	End Function

	Public Sub Insert(pEntity As Entities.VelvelorArchivKategorien, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim strSQL As String = SQLInsertString
			' The parameters are built from the current filter, matching the cached insert
			' columns.
			Dim rdictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			DA.DBNonQuery(DBName, strSQL, rdictParams)

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

	Public Sub Update(pEntity As Entities.VelvelorArchivKategorien, ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""
		Try
			Dim strSQL As String = SQLUpdateString
			' The key condition is appended to the cached set clause and treats an empty
			' Bezeichnung and a zero Reihenfolge as in Delete.
			strSQL &= " where ([Bezeichnung] = @Bezeichnung" & If(String.IsNullOrEmpty(pEntity.Bezeichnung), " or [Bezeichnung] is null)", ")")
			strSQL &= " and ([Reihenfolge] = @Reihenfolge" & If(pEntity.Reihenfolge = Nothing, " or [Reihenfolge] is null)", ")")

			Dim rdictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' The key parameters are needed by the where clause even when the filter leaves them
			' out of the set clause. The indexer adds a missing key or overwrites an existing one.
			rdictParams("Bezeichnung") = pEntity.Bezeichnung
			rdictParams("Reihenfolge") = pEntity.Reihenfolge
			DA.DBNonQuery(DBName, strSQL, rdictParams)

		Catch ex As Exception
			prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub

#End Region

End Class
End Namespace
