' Maps ArbeitszeitGruppe entities to one database table and back through SQL text built from a
' shared property-to-column mapping. The insert, select and update statements are built lazily
' from DBColumnMapping, narrowed by PropertiesFilter, and cached per instance. Changing the filter
' clears that cache, so the next use rebuilds the statements. Writes turn an entity into a
' parameter dictionary whose keys match the @names in the SQL and pass it to DA.DBNonQuery. Reads
' append a where clause to the select statement and run DA.DBSelect with
' CreateEntityFromDataReader as the per-row callback. Public methods catch exceptions and report
' them through a ByRef message string.
Namespace Common.VB.Data.Repositories

	Public Class ArbeitszeitGruppeRepository

		''' <summary>
		''' Database key passed to every DA call and combined with TableName by DA.GetTableName to
		''' form the table reference in each statement.
		''' </summary>
		Public Shared ReadOnly Property DBName() As String
			Get
				Return "SMitarb"
			End Get
		End Property

		Public Shared ReadOnly Property TableName() As String
			Get
				Return "ArbeitszeitGruppen"
			End Get
		End Property

		''' <summary>
		''' Prefix that qualifies the table in the select statement and prefixes every result column
		''' alias. Here it is Left("SMitarb", 6) &amp; Left("ArbeitszeitGruppen", 6) =
		''' "SMitarArbeit".
		''' </summary>
		Friend Shared ReadOnly Property TableAlias() As String
			Get
				Return Left(DBName, 6) & Left(TableName, 6)
			End Get
		End Property

		''' <summary>
		''' Data access object received in the constructor; all statements run through it.
		''' </summary>
		Private ReadOnly Property DA() As Classes.DataAccess

		''' <summary>
		''' An empty filter means every mapped property takes part in SQL building and parameters. A
		''' non-empty filter limits both to the listed property names, so the SQL columns and the
		''' parameter keys stay in step.
		''' </summary>
		Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)

		''' <summary>
		''' Built once on first access and shared by all instances. Keys are entity property names,
		''' used as parameter names and alias suffixes. Values are database column names.
		''' </summary>
		Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
			Get
				If IsNothing(_DBColumnMapping) Then
					_DBColumnMapping = New Dictionary(Of String, String)
					With _DBColumnMapping
						.Add("RecordNr", "RecordNr")
						.Add("ArbeitszeitGruppenGuid", "ArbeitszeitGruppenGuid")
						.Add("Bezeichnung", "Bezeichnung")
						.Add("StandardProjekt", "StandardProjekt")
						.Add("LohnartNummer", "LohnartNummer")
						.Add("AngelegtWer", "AngelegtWer")
						.Add("AngelegtWann", "AngelegtWann")
						.Add("BearbeitetWer", "BearbeitetWer")
						.Add("BearbeitetWann", "BearbeitetWann")
						.Add("Bemerkung", "Bemerkung")
						.Add("AnzeigeInWinPlaner", "AnzeigeInWinPlaner")
					End With
				End If

				Return _DBColumnMapping
			End Get
		End Property
		Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

		Public Sub New(pDA As Classes.DataAccess)
			_DA = pDA

			' Removing before adding keeps exactly one subscription of this handler.
			RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
			AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		End Sub

		''' <summary>
		''' Emptying the cached strings makes each SQL property see IsNullOrEmpty on its next read
		''' and rebuild under the new filter.
		''' </summary>
		Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
			_SQLInsertString = String.Empty
			_SQLSelectString = String.Empty
			_SQLUpdateString = String.Empty
		End Sub

#Region "SQL-Strings"
		Private _SQLInsertString As String = ""
		''' <summary>
		''' RecordNr is always left out of the column and value lists. Insert removes the same key
		''' from its parameters, so the placeholders and parameters match one to one.
		''' </summary>
		Private ReadOnly Property SQLInsertString() As String
			Get
				If String.IsNullOrEmpty(_SQLInsertString) Then
					Dim sql As New Text.StringBuilder
					Dim columnMapping As New Dictionary(Of String, String)

					For Each kvp In DBColumnMapping
						' Same filter rule as in CreateParamsDictFromEntity, so every @placeholder
						' produced here has a parameter of the same name.
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
							columnMapping.Add(kvp.Key, kvp.Value)
						End If
					Next

					columnMapping.Remove("RecordNr")
					Dim columns = columnMapping.Values.ToList
					Dim properties = columnMapping.Keys.ToList

					sql.Append("insert into " & DA.GetTableName(DBName, TableName))
					' Column names come from the mapping values and placeholders from the keys,
					' both in the same dictionary order. Example: "([Bezeichnung], [Bemerkung])
					' values (@Bezeichnung, @Bemerkung)".
					sql.Append(" ([" & String.Join("], [", columns) & "])")
					sql.Append(" values (@" & String.Join(", @", properties) & ")")

					_SQLInsertString = sql.ToString
				End If

				Return _SQLInsertString
			End Get
		End Property

		Private _SQLSelectString As String = ""
		Private ReadOnly Property SQLSelectString() As String
			Get
				If String.IsNullOrEmpty(_SQLSelectString) Then
					Dim sql As New Text.StringBuilder
					Dim columnMapping As New Dictionary(Of String, String)

					For Each kvp In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
							columnMapping.Add(kvp.Key, kvp.Value)
						End If
					Next

					sql.Append("select ")
					For Each kvp In columnMapping
						' Each column is aliased as TableAlias plus the property name. For
						' example, SMitarArbeit.[Bezeichnung] as [SMitarArbeitBezeichnung] is the
						' exact name CreateEntityFromDataReader looks up.
						sql.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
					Next
					' Drops the trailing ", " left by the last column.
					sql.Remove(sql.Length - 2, 2)
					sql.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

					_SQLSelectString = sql.ToString
				End If

				Return _SQLSelectString
			End Get
		End Property

		Private _SQLUpdateString As String = ""
		''' <summary>
		''' Has no where clause. Update appends its own, and the cached text is reused for every
		''' call.
		''' </summary>
		Private ReadOnly Property SQLUpdateString() As String
			Get
				If String.IsNullOrEmpty(_SQLUpdateString) Then
					Dim sql As New Text.StringBuilder
					Dim columnMapping As New Dictionary(Of String, String)

					For Each kvp In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
							columnMapping.Add(kvp.Key, kvp.Value)
						End If
					Next

					columnMapping.Remove("RecordNr")

					sql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
					For Each kvp In columnMapping
						sql.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
					Next
					sql.Remove(sql.Length - 2, 2)

					_SQLUpdateString = sql.ToString
				End If

				Return _SQLUpdateString
			End Get
		End Property
#End Region

#Region "Create Entities from DB"
		''' <summary>
		''' Finds each column by its aliased name instead of by position, so a select restricted by
		''' PropertiesFilter still maps. Properties whose column is absent keep the entity's default
		''' value.
		''' </summary>
		Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Data.Entities.ArbeitszeitGruppe
			' FieldCount minus one is the last index, so the Range of columnsCount + 1 covers
			' every field.
			Dim columnsCount = pDataReader.FieldCount - 1
			Dim columnList = (From idx In Enumerable.Range(0, columnsCount + 1)
											 Select pDataReader.GetName(idx)).ToList
			Dim idxColumn As Integer
			Dim newEntity As New Data.Entities.ArbeitszeitGruppe
			With newEntity

				idxColumn = columnList.IndexOf(TableAlias & "RecordNr")
				If idxColumn >= 0 Then .RecordNr = Common.VB.Classes.DataAccess.CInt(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "ArbeitszeitGruppenGuid")
				If idxColumn >= 0 Then .ArbeitszeitGruppenGuid = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "Bezeichnung")
				If idxColumn >= 0 Then .Bezeichnung = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "StandardProjekt")
				If idxColumn >= 0 Then .StandardProjekt = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "LohnartNummer")
				If idxColumn >= 0 Then .LohnartNummer = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "AngelegtWer")
				If idxColumn >= 0 Then .AngelegtWer = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "AngelegtWann")
				If idxColumn >= 0 Then .AngelegtWann = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "BearbeitetWer")
				If idxColumn >= 0 Then .BearbeitetWer = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "BearbeitetWann")
				If idxColumn >= 0 Then .BearbeitetWann = Common.VB.Classes.DataAccess.CDate(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "Bemerkung")
				If idxColumn >= 0 Then .Bemerkung = Common.VB.Classes.DataAccess.CStr(pDataReader.Item(idxColumn))
				idxColumn = columnList.IndexOf(TableAlias & "AnzeigeInWinPlaner")
				If idxColumn >= 0 Then .AnzeigeInWinPlaner = Common.VB.Classes.DataAccess.CBool(pDataReader.Item(idxColumn))

			End With

			Return newEntity
		End Function

#End Region

#Region "Entity to ParamsDict"
		Private Function CreateParamsDictFromEntity(pEntity As Data.Entities.ArbeitszeitGruppe) As Dictionary(Of String, Object)
			Dim params As New Dictionary(Of String, Object)

			With params

				' RecordNr is added when the filter allows it; Insert and Update then remove it
				' again, because they supply it separately or not at all.
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitGruppenGuid") Then .Add("ArbeitszeitGruppenGuid", pEntity.ArbeitszeitGruppenGuid)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then .Add("Bezeichnung", pEntity.Bezeichnung)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StandardProjekt") Then .Add("StandardProjekt", pEntity.StandardProjekt)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnartNummer") Then .Add("LohnartNummer", pEntity.LohnartNummer)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWer") Then .Add("BearbeitetWer", pEntity.BearbeitetWer)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWann") Then .Add("BearbeitetWann", pEntity.BearbeitetWann)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnzeigeInWinPlaner") Then .Add("AnzeigeInWinPlaner", pEntity.AnzeigeInWinPlaner)

			End With

			Return params
		End Function

#End Region

#Region "CRUD - Create, Read, Update, Delete"

#Region "Create"

		Public Sub Insert(pEntity As Data.Entities.ArbeitszeitGruppe, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim sql = SQLInsertString
				Dim params = CreateParamsDictFromEntity(pEntity)
				' The insert statement has no @RecordNr placeholder, so the value must not be
				' sent.
				params.Remove("RecordNr")

				DA.DBNonQuery(DBName, sql, params)

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)

			End Try

		End Sub

#End Region

#Region "Read"

		Public Function GetByArbeitszeitGruppenGuid(pstrArbeitszeitGruppenGuid As String, ByRef prefstrErrMsg As String) As Data.Entities.ArbeitszeitGruppe
			Dim result As Data.Entities.ArbeitszeitGruppe = Nothing
			prefstrErrMsg = ""

			Try
				' With an empty or Nothing argument the clause also matches rows whose column is
				' null. Example: passing "" yields "where (SMitarArbeit.[ArbeitszeitGruppenGuid] =
				' @ArbeitszeitGruppenGuid or SMitarArbeit.[ArbeitszeitGruppenGuid] is null)".
				Dim sql = $"where ({TableAlias}.[ArbeitszeitGruppenGuid] = @ArbeitszeitGruppenGuid" &
											If(String.IsNullOrEmpty(pstrArbeitszeitGruppenGuid),
												$" or {TableAlias}.[ArbeitszeitGruppenGuid] is null)",
												")"
												)
				Dim params As New Dictionary(Of String, Object) From {
					{"ArbeitszeitGruppenGuid", pstrArbeitszeitGruppenGuid}
				}
				' GetList catches its own errors and returns an empty list with the message set
				' through the shared ByRef string. In that case the result stays Nothing and the
				' caller still receives the message.
				Dim result_lst As List(Of Data.Entities.ArbeitszeitGruppe) = GetList(sql, params, prefstrErrMsg)

				' Only the first row is returned when several match.
				If result_lst.Count > 0 Then result = result_lst(0)

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)

			End Try

			Return result
		End Function

		Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Data.Entities.ArbeitszeitGruppe
			Dim result As Data.Entities.ArbeitszeitGruppe = Nothing
			prefstrErrMsg = ""

			Try
				Dim sql = $"where {TableAlias}.[RecordNr] = @RecordNr"
				Dim params As New Dictionary(Of String, Object) From {
					{"RecordNr", pintRecordNr}
				}
				Dim result_lst As List(Of Data.Entities.ArbeitszeitGruppe) = GetList(sql, params, prefstrErrMsg)

				If result_lst.Count > 0 Then result = result_lst(0)

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)

			End Try

			Return result
		End Function

		''' <summary>
		''' pstrAddSQL is appended after the select statement, so it must be a clause that fits
		''' there, such as a where clause using the table alias. On failure the returned list is
		''' empty rather than Nothing.
		''' </summary>
		Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Data.Entities.ArbeitszeitGruppe)
			Dim result As New List(Of Data.Entities.ArbeitszeitGruppe)
			prefstrErrMsg = ""

			Try
				Dim sql = SQLSelectString & " " & pstrAddSQL

				' DBSelect calls CreateEntityFromDataReader per row. OfType keeps only
				' ArbeitszeitGruppe items in the typed list.
				result = DA.DBSelect(DBName, sql, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Data.Entities.ArbeitszeitGruppe).ToList

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)

			End Try

			Return result
		End Function

		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Data.Entities.ArbeitszeitGruppe)
			' Empty extra SQL and no parameters read every row of the table.
			Return GetList("", Nothing, prefstrErrMsg)
		End Function

#End Region

#Region "Update"

		Public Sub Update(pEntity As Data.Entities.ArbeitszeitGruppe, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim sql = SQLUpdateString
				' The condition uses the unqualified column because the update statement has no
				' alias.
				sql &= " where [RecordNr] = @RecordNr"

				Dim params = CreateParamsDictFromEntity(pEntity)
				' RecordNr is removed because the set list excludes it. It is then re-added below
				' for the where clause.
				params.Remove("RecordNr")

				Dim paramsWhere As New Dictionary(Of String, Object)
				params.ToList.ForEach(Sub(kvp) paramsWhere.Add(kvp.Key, kvp.Value))
				' Added last and taken from the entity regardless of PropertiesFilter, so the row
				' key is always bound even when the filter omits RecordNr.
				paramsWhere.Add("RecordNr", pEntity.RecordNr)

				DA.DBNonQuery(DBName, sql, paramsWhere)

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)

			End Try

		End Sub

#End Region

#Region "Delete"
		Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				' Does not use PropertiesFilter or any cached statement; it removes the row with
				' the given RecordNr.
				Dim sql = $"delete from {DA.GetTableName(DBName, TableName)} where [RecordNr] = @RecordNr"
				Dim params As New Dictionary(Of String, Object) From {
					{"RecordNr", pintRecordNr}
				}

				DA.DBNonQuery(DBName, sql, params)

			Catch ex As Exception
				prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)

			End Try

		End Sub
#End Region

#End Region

	End Class

End Namespace
