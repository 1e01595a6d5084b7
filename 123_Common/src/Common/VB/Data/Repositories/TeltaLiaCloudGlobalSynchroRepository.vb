' Builds and runs parameterised SQL for the Synchro table through a DataAccess instance, and maps
' rows to and from TeltaLiaCloudGlobalSynchro entities. Insert, select and update statements are
' built lazily from DBColumnMapping, narrowed by the instance's PropertiesFilter, and cached until
' that filter changes. Every read goes through GetList, which puts the cached select in front of a
' where clause and passes each row to CreateEntityFromDataReader. Writes use
' CreateParamsDictFromEntity, so parameter names match the generated placeholders. Lookup filters
' treat an empty string or a zero FirmenNr as also matching NULL columns.
Imports System.Text
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
	''' <summary>
	''' Repository for the "Synchro" table in the XEVDAVELGlobal database. Every public method
	''' returns errors through prefstrErrMsg instead of throwing: it is reset to "" first and holds
	''' the message if something failed.
	''' </summary>
	Public Class TeltaLiaCloudGlobalSynchroRepository

#Region "Member"

		''' <summary>
		''' Supplied by the constructor; every statement gets its physical table name from this
		''' object and is run through it.
		''' </summary>
		Private _DA As Classes.DataAccess

#End Region

#Region "Properties"
		''' <summary>
		''' Keys are entity property names, used as parameter names and alias suffixes; values are
		''' the bracketed column names. Built on first access and shared by all instances.
		''' </summary>
		Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
		Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
			Get
				If IsNothing(_DBColumnMapping) Then
					_DBColumnMapping = New Dictionary(Of String, String)
					With _DBColumnMapping
						.Add("RecordNr", "RecordNr")
						.Add("BezugAuf", "BezugAuf")
						.Add("Bereich", "Bereich")
						.Add("SynchronisiertAm", "SynchronisiertAm")
						.Add("SynchronisiertVon", "SynchronisiertVon")
						.Add("Löschen", "Löschen")
						.Add("FirmenNr", "FirmenNr")
					End With
				End If
				Return _DBColumnMapping
			End Get
		End Property

		Private ReadOnly Property DA As Classes.DataAccess
			Get
				Return _DA
			End Get
		End Property

		''' <summary>
		''' Wird zur Beschleunigung intern verwendet
		''' </summary>
		''' <returns></returns>
		Public Shared ReadOnly Property DBName As String
			Get
				Return "XEVDAVELGlobal"
			End Get
		End Property

		''' <summary>
		''' When empty, every mapped property is used; otherwise only the listed names appear in the
		''' generated SQL and parameters and in the columns read back. Editing it clears the cached
		''' statements through the CollectionChanged handler wired in the constructor.
		''' </summary>
		Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)

		''' <summary>
		''' Wird zur Beschleunigung intern verwendet
		''' </summary>
		''' <returns></returns>
		Private _SQLInsertString As String = ""
		Private ReadOnly Property SQLInsertString As String
			Get
				' An empty string means "not built yet", so the statement is rebuilt after the
				' filter handler clears it.
				If String.IsNullOrEmpty(_SQLInsertString) Then
					Dim sb As New StringBuilder()
					Dim dictMapping As New Dictionary(Of String, String) ' PropertyName / Kurzname der Spalte
					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
							dictMapping.Add(kvp.Key, kvp.Value)
						End If
					Next
					' Feldliste erzeugen
					dictMapping.Remove("RecordNr")
					' The column list and the parameter list both come from the same dictionary,
					' so the n-th column lines up with the n-th placeholder. With a filter of
					' Bereich and FirmenNr this yields "insert into <table> ([Bereich],
					' [FirmenNr]) values (@Bereich, @FirmenNr)"; RecordNr is never inserted, even
					' if the filter lists it.
					Dim ColumnNames As List(Of String) = dictMapping.Values.ToList
					Dim PropertyNames As List(Of String) = dictMapping.Keys.ToList
					sb.Append("insert into " & DA.GetTableName(DBName, TableName))
					sb.Append(" ([" & String.Join("], [", ColumnNames) & "])") ' Feldliste anfügen
					sb.Append(" values (@" & String.Join(", @", PropertyNames) & ")") ' Parameterliste anfügen
					_SQLInsertString = sb.ToString
				End If
				Return _SQLInsertString
			End Get
		End Property

		''' <summary>
		''' Wird zur Beschleunigung intern verwendet
		''' </summary>
		''' <returns></returns>
		Private _SQLSelectString As String = ""
		Private ReadOnly Property SQLSelectString As String
			Get
				If String.IsNullOrEmpty(_SQLSelectString) Then
					Dim sb As New StringBuilder()
					Dim dictMapping As New Dictionary(Of String, String) ' PropertyName / Kurzname der Spalte
					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
							dictMapping.Add(kvp.Key, kvp.Value)
						End If
					Next
					sb.Append("select ")
					' Felder anfügen
					For Each kvp As KeyValuePair(Of String, String) In dictMapping
						' Each column is aliased as TableAlias plus property name, e.g.
						' "TELTALIASynchrBezugAuf". CreateEntityFromDataReader finds values only by
						' these aliases, so both places must change together.
						sb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
					Next
					' Cuts the trailing ", " after the last column, so the filter must leave at
					' least one mapped property; otherwise part of "select " itself is removed.
					sb.Remove(sb.Length - 2, 2)
					' The table gets the same alias used in the column list, which is why where
					' clauses passed to GetList must qualify columns with TableAlias.
					sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
					_SQLSelectString = sb.ToString
				End If
				Return _SQLSelectString
			End Get
		End Property

		''' <summary>
		''' Wird zur Beschleunigung intern verwendet
		''' </summary>
		''' <returns></returns>
		Private _SQLUpdateString As String = ""
		Private ReadOnly Property SQLUpdateString As String
			Get
				If String.IsNullOrEmpty(_SQLUpdateString) Then
					Dim sb As New StringBuilder()
					Dim dictMapping As New Dictionary(Of String, String) ' PropertyName / Kurzname der Spalte
					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
							dictMapping.Add(kvp.Key, kvp.Value)
						End If
					Next
					' Feldliste erzeugen
					dictMapping.Remove("RecordNr")
					' The statement ends with the set list and has no where clause; Update adds
					' the RecordNr condition each time it runs.
					sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
					For Each kvp As KeyValuePair(Of String, String) In dictMapping
						sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
					Next
					' Removes the trailing ", "; as with the select, at least one property other
					' than RecordNr must survive the filter.
					sb.Remove(sb.Length - 2, 2)
					_SQLUpdateString = sb.ToString
				End If
				Return _SQLUpdateString
			End Get
		End Property

		''' <summary>
		''' Wird zur Beschleunigung intern verwendet
		''' </summary>
		''' <returns></returns>
		Friend Shared ReadOnly Property TableAlias As String
			Get
				' The alias is the first six characters of each name: "TELTALIA" & "Synchr" gives
				' "TELTALIASynchr".
				Return Left(DBName, 6) & Left(TableName, 6)
			End Get
		End Property

		''' <summary>
		''' Wird zur Beschleunigung intern verwendet
		''' </summary>
		''' <returns></returns>
		Public Shared ReadOnly Property TableName As String
			Get
				Return "Synchro"
			End Get
		End Property

#End Region

#Region "Constructor"

		Public Sub New(pDA As Classes.DataAccess)
			_DA = pDA
			' Removing before adding keeps the handler attached exactly once; on a fresh instance
			' the removal has nothing to detach.
			RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
			AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		End Sub

#End Region

#Region "Private Methods"

		Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object,
												  e As Specialized.NotifyCollectionChangedEventArgs)
			' Clearing all three caches makes the next access of each SQL property rebuild it
			' against the new filter. The filter belongs to the instance, so other repository
			' instances keep their own strings.
			_SQLInsertString = String.Empty
			_SQLSelectString = String.Empty
			_SQLUpdateString = String.Empty
		End Sub

		''' <summary>
		''' Shared so it can be passed as a delegate to DBSelect. A property is filled only when its
		''' aliased column is present, so rows from a filtered select leave unselected properties at
		''' the entity's defaults, and extra columns are ignored. With DBName "XEVDAVELGlobal" and
		''' TableName "Synchro", TableAlias is "XEVDAVSynchr", so BezugAuf is looked up as
		''' "XEVDAVSynchrBezugAuf".
		''' </summary>
		Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Data.Entities.TeltaLiaCloudGlobalSynchro
			' Enthält der DataReader eine Phantomspalte von aussen?
			Dim lstFieldNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero As Integer, index As Integer) As String
																											  Return pDataReader.GetName(index)
																										  End Function).ToList
			Dim intIdx As Integer
			Dim entResult As New Data.Entities.TeltaLiaCloudGlobalSynchro
			With entResult
				intIdx = lstFieldNames.IndexOf(TableAlias & "RecordNr")
				If intIdx >= 0 Then .RecordNr = Classes.DataAccess.CInt(pDataReader(intIdx))
				intIdx = lstFieldNames.IndexOf(TableAlias & "BezugAuf")
				If intIdx >= 0 Then .BezugAuf = Classes.DataAccess.CStr(pDataReader(intIdx))
				intIdx = lstFieldNames.IndexOf(TableAlias & "Bereich")
				If intIdx >= 0 Then .Bereich = Classes.DataAccess.CStr(pDataReader(intIdx))
				intIdx = lstFieldNames.IndexOf(TableAlias & "SynchronisiertAm")
				If intIdx >= 0 Then .SynchronisiertAm = Classes.DataAccess.CDate(pDataReader(intIdx))
				intIdx = lstFieldNames.IndexOf(TableAlias & "SynchronisiertVon")
				If intIdx >= 0 Then .SynchronisiertVon = Classes.DataAccess.CStr(pDataReader(intIdx))
				intIdx = lstFieldNames.IndexOf(TableAlias & "Löschen")
				If intIdx >= 0 Then .Löschen = Classes.DataAccess.CBool(pDataReader(intIdx))
				intIdx = lstFieldNames.IndexOf(TableAlias & "FirmenNr")
				If intIdx >= 0 Then .FirmenNr = Classes.DataAccess.CInt(pDataReader(intIdx))
			End With
			Return entResult
		End Function

		''' <summary>
		''' Each Add runs only for properties the filter allows, so the parameters match the
		''' placeholders of the filtered insert or update.
		''' </summary>
		Private Function CreateParamsDictFromEntity(pEntity As Data.Entities.TeltaLiaCloudGlobalSynchro) As Dictionary(Of String, Object)
			Dim dictResult As New Dictionary(Of String, Object)
			With dictResult
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BezugAuf") Then .Add("BezugAuf", pEntity.BezugAuf)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bereich") Then .Add("Bereich", pEntity.Bereich)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SynchronisiertAm") Then .Add("SynchronisiertAm", pEntity.SynchronisiertAm)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SynchronisiertVon") Then .Add("SynchronisiertVon", pEntity.SynchronisiertVon)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Löschen") Then .Add("Löschen", pEntity.Löschen)
				If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmenNr") Then .Add("FirmenNr", pEntity.FirmenNr)
			End With
			Return dictResult
		End Function

		''' <summary>
		''' Löscht einen Datensatz
		''' </summary>
		''' <param name="pintRecordNr">Schlüssel des zu löschenden Datensatzes</param>
		''' <param name="prefstrErrMsg">Fehlermeldung, falls die Funktion nicht erfolgreich war</param>
		Public Sub Delete(ByVal pintRecordNr As Integer,
						  ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""
			Try
				' The key is matched on the bare table with no alias, because this statement does
				' not go through SQLSelectString.
				Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
				Dim dictParams As New Dictionary(Of String, Object)
				dictParams.Add("RecordNr", pintRecordNr)
				DA.DBNonQuery(DBName, strSQL, dictParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		''' <summary>
		''' Löscht alle Datensätze
		''' </summary>
		''' <param name="prefstrErrMsg">Fehlermeldung, falls die Funktion nicht erfolgreich war</param>
		Public Sub DeleteAll(ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""
			Try
				' With no where clause and no parameters, every row of the table is removed.
				Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName)
				DA.DBNonQuery(DBName, strSQL, Nothing)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub


		Public Sub DeleteByBezugAufFirmenNr(pstrBezugAuf As String,
										   pintFirmenNr As Integer,
										   ByRef prefstrErrMsg As String)
			Dim strSQL As String
			Dim dictParams As Dictionary(Of String, Object)
			prefstrErrMsg = ""
			Try
				' An empty or Nothing BezugAuf, or a FirmenNr of 0, widens that condition to also
				' match NULL. For ("", 0) the clause is "where ([BezugAuf] = @BezugAuf or
				' [BezugAuf] is null) and ([FirmenNr] = @FirmenNr or [FirmenNr] is null)"; for
				' ("X", 5) each pair of parentheses holds only the equality.
				strSQL = "delete from " & DA.GetTableName(DBName, TableName) _
					   & " where ([BezugAuf] = @BezugAuf" & If(String.IsNullOrEmpty(pstrBezugAuf), " or [BezugAuf] is null)", ")") _
					   & " and ([FirmenNr] = @FirmenNr" & If(pintFirmenNr = 0, " or [FirmenNr] is null)", ")")
				dictParams = New Dictionary(Of String, Object)
				dictParams.Add("BezugAuf", pstrBezugAuf)
				dictParams.Add("FirmenNr", pintFirmenNr)
				DA.DBNonQuery(DBName, strSQL, dictParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		Public Sub DeleteByFirmenNr(pintFirmenNr As Integer,
								   ByRef prefstrErrMsg As String)
			Dim strSQL As String
			Dim dictParams As Dictionary(Of String, Object)
			prefstrErrMsg = ""
			Try
				' Same NULL widening for a FirmenNr of 0 as in DeleteByBezugAufFirmenNr.
				strSQL = "delete from " & DA.GetTableName(DBName, TableName) _
					   & " where ([FirmenNr] = @FirmenNr" & If(pintFirmenNr = 0, " or [FirmenNr] is null)", ")")
				dictParams = New Dictionary(Of String, Object)
				dictParams.Add("FirmenNr", pintFirmenNr)
				DA.DBNonQuery(DBName, strSQL, dictParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		''' <summary>
		''' Liefert eine Entität anhand von BezugAuf, Bereich und FirmenNr
		''' </summary>
		''' <param name="pstrBezugAuf">Bezug</param>
		''' <param name="pstrBereich">Bereich</param>
		''' <param name="pintFirmenNr">Firmennummer</param>
		''' <param name="prefstrErrMsg">Fehlermeldung, falls die Funktion nicht erfolgreich war</param>
		''' <returns>Entität bei Erfolg, sonst Nothing</returns>
		Public Function GetByBezugAufBereichFirmenNr(pstrBezugAuf As String,
										   pstrBereich As String,
										   pintFirmenNr As Integer,
										   ByRef prefstrErrMsg As String) As Data.Entities.TeltaLiaCloudGlobalSynchro
			Dim entResult As Data.Entities.TeltaLiaCloudGlobalSynchro = Nothing
			prefstrErrMsg = ""
			Try
				' Conditions are qualified with TableAlias because GetList places them after the
				' aliased from clause. Each of the three also matches NULL when its argument is
				' empty or zero.
				Dim strSQL As String = "where (" & TableAlias & ".[BezugAuf] = @BezugAuf" & If(String.IsNullOrEmpty(pstrBezugAuf), " or " & TableAlias & ".[BezugAuf] is null)", ")")
				strSQL &= " and (" & TableAlias & ".[Bereich] = @Bereich" & If(String.IsNullOrEmpty(pstrBereich), " or " & TableAlias & ".[Bereich] is null)", ")")
				strSQL &= " and (" & TableAlias & ".[FirmenNr] = @FirmenNr" & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
				Dim dictParams As New Dictionary(Of String, Object)
				dictParams.Add("BezugAuf", pstrBezugAuf)
				dictParams.Add("Bereich", pstrBereich)
				dictParams.Add("FirmenNr", pintFirmenNr)
				Dim lst As List(Of Data.Entities.TeltaLiaCloudGlobalSynchro) = GetList(strSQL, dictParams, prefstrErrMsg)
				' On failure GetList sets the message and returns an empty list, so this returns
				' Nothing. The statement has no order by, so with several matches this code does
				' not decide which row comes first.
				If lst.Count > 0 Then entResult = lst(0)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
			Return entResult
		End Function

		''' <summary>
		''' Liefert eine Entität anhand des Schlüssels
		''' </summary>
		''' <param name="pintRecordNr">Primärschlüssel</param>
		''' <param name="prefstrErrMsg">Fehlermeldung, falls die Funktion nicht erfolgreich war</param>
		''' <returns>Entität bei Erfolg, sonst Nothing</returns>
		Public Function GetByRecordNr(ByVal pintRecordNr As Integer,
									  ByRef prefstrErrMsg As String) As Data.Entities.TeltaLiaCloudGlobalSynchro
			Dim entResult As Data.Entities.TeltaLiaCloudGlobalSynchro = Nothing
			prefstrErrMsg = ""
			Try
				Dim strSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
				Dim dictParams As New Dictionary(Of String, Object)
				dictParams.Add("RecordNr", pintRecordNr)
				Dim lst As List(Of Data.Entities.TeltaLiaCloudGlobalSynchro) = GetList(strSQL, dictParams, prefstrErrMsg)
				If lst.Count > 0 Then entResult = lst(0)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
			Return entResult
		End Function

		''' <summary>
		''' The central read path: pstrAddSQL is appended after the cached select, so it must be a
		''' clause that is valid after the from and must use TableAlias-qualified columns. On error
		''' the message is set and an empty list, not Nothing, is returned.
		''' </summary>
		Private Function GetList(pstrAddSQL As String,
								 pdicParams As Dictionary(Of String, Object),
								 ByRef prefstrErrMsg As String) As List(Of Data.Entities.TeltaLiaCloudGlobalSynchro)
			Dim lstResult As New List(Of Data.Entities.TeltaLiaCloudGlobalSynchro)
			prefstrErrMsg = ""
			Try
				Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
				' OfType keeps only entity instances from what DBSelect returns and drops anything
				' else, such as Nothing.
				lstResult = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Data.Entities.TeltaLiaCloudGlobalSynchro).ToList
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
			Return lstResult
		End Function

		Public Function GetListByBereichFirmenNr(ByVal pstrBereich As String,
										  ByVal pintFirmenNr As Integer,
										  ByRef prefstrErrMsg As String) As List(Of Data.Entities.TeltaLiaCloudGlobalSynchro)
			' No Try is needed here, because GetList catches errors itself and reports them
			' through prefstrErrMsg.
			Dim strFilter As String = " where (" & TableAlias & ".[FirmenNr] = @FirmenNr" & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
			strFilter &= " and (" & TableAlias & ".[Bereich] = @Bereich" & If(String.IsNullOrEmpty(pstrBereich), " or " & TableAlias & ".[Bereich] is null)", ")")
			Dim dictParams As New Dictionary(Of String, Object)
			dictParams.Add("FirmenNr", pintFirmenNr)
			dictParams.Add("Bereich", pstrBereich)
			Return GetList(strFilter, dictParams, prefstrErrMsg)
		End Function

		Public Function GetListByFirmenNr(ByVal pintFirmenNr As Integer,
										  ByRef prefstrErrMsg As String) As List(Of Data.Entities.TeltaLiaCloudGlobalSynchro)
			' A FirmenNr of 0 also returns rows whose FirmenNr is NULL.
			Dim strFilter As String = " where (" & TableAlias & ".[FirmenNr] = @FirmenNr" & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
			Dim dictParams As New Dictionary(Of String, Object)
			dictParams.Add("FirmenNr", pintFirmenNr)
			Return GetList(strFilter, dictParams, prefstrErrMsg)
		End Function

		Public Sub Insert(ByVal pEntity As Data.Entities.TeltaLiaCloudGlobalSynchro,
				  ByRef prefstrErrMsg As String)
			Dim dictParams As Dictionary(Of String, Object)
			prefstrErrMsg = ""
			Try
				' A FirmenNr of 0 is rejected before any SQL runs. The exception is caught below
				' and comes back only as the message, and nothing is inserted.
				If pEntity.FirmenNr = 0 Then
					Throw New ArgumentException("FirmenNr darf nicht 0 sein.", "pEntity.FirmenNr")
				End If
				Dim strSQL As String = SQLInsertString
				' RecordNr must be removed because the insert statement never has a RecordNr
				' placeholder, whether or not the filter lists it.
				dictParams = CreateParamsDictFromEntity(pEntity)
				dictParams.Remove("RecordNr")
				DA.DBNonQuery(DBName, strSQL, dictParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		Public Sub Update(ByVal pEntity As Data.Entities.TeltaLiaCloudGlobalSynchro,
						  ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""
			Try
				Dim strSql As String = SQLUpdateString
				' Limits every update to the one row whose RecordNr matches the entity.
				strSql &= " where [RecordNr] = @RecordNr"
				Dim dictNewParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
				dictNewParams.Remove("RecordNr")
				' The filtered values are copied into a new dictionary and the key is added
				' afterwards, so RecordNr is always supplied from the entity, even when
				' PropertiesFilter excludes it.
				Dim dictParams As New Dictionary(Of String, Object)
				dictNewParams.ToList.ForEach(Sub(kvp) dictParams.Add(kvp.Key, kvp.Value))
				dictParams.Add("RecordNr", pEntity.RecordNr)
				DA.DBNonQuery(DBName, strSql, dictParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

#End Region

	End Class
End Namespace
