' Reads and writes the rows of one table, which DA.GetTableName resolves from the database name
' "Firmen" and the table name "ZBed", as Zahlungsbedingung entities. DBColumnMapping pairs six
' property names with column names, and the insert, select and update SQL is built from it on
' first use and cached per instance. PropertiesFilter narrows both the SQL and the parameters to
' the listed properties, and any change to it clears the cached SQL. Selects alias each column as
' TableAlias plus the property name, and CreateEntityFromDataReader looks columns up by those
' aliases. Public methods catch every exception and report it through the ByRef message, which is
' left empty on success.
Imports System.Data.SqlClient
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

	Public Class ZahlungsbedingungRepository

#Region "Private Fields"

		''' <summary>
		''' Set only by the constructor; it supplies the table name and runs every query.
		''' </summary>
		Private _DA As Common.VB.Classes.DataAccess
		''' <summary>
		''' When empty, all mapped properties are used. Otherwise only the names listed here that
		''' also appear in DBColumnMapping go into SQL and parameters.
		''' </summary>
		Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
		''' <summary>
		''' Empty means the insert SQL must be rebuilt on next access. The select and update caches
		''' below follow the same rule.
		''' </summary>
		Private _SQLInsertString As String = ""
		Private _SQLSelectString As String = ""
		Private _SQLUpdateString As String = ""
		''' <summary>
		''' Shared by all instances and built on the first read of DBColumnMapping.
		''' </summary>
		Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region ' Private Fields

#Region "Properties"

		Private ReadOnly Property DA As Common.VB.Classes.DataAccess
			Get
				Return _DA
			End Get
		End Property

		Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
			Get
				If IsNothing(_DBColumnMapping) Then
					_DBColumnMapping = New Dictionary(Of String, String)

					With _DBColumnMapping
						.Add("Nummer", "Nummer")
						.Add("Zeitraum1", "Zeitraum1")
						.Add("Skonto", "Skonto")
						.Add("Zeitraum2", "Zeitraum2")
						.Add("Text", "Text")
						.Add("DATEVNummer", "DATEVNummer")
					End With
				End If

				Return _DBColumnMapping
			End Get
		End Property

		Public Shared ReadOnly Property DBName As String
			Get
				Return "Firmen"
			End Get
		End Property

		Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
			Get
				Return _PropertiesFilter
			End Get
		End Property

		Private ReadOnly Property SQLInsertString As String
			Get
				' With a filter of "Nummer" and "Text" this builds "insert into <table> ([Nummer],
				' [Text]) values (@Nummer, @Text)".
				If String.IsNullOrEmpty(_SQLInsertString) Then
					Dim Sb As New StringBuilder
					Dim dicDBColumnMapping As New Dictionary(Of String, String)

					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains(kvp.Key) Then
							dicDBColumnMapping.Add(kvp.Key, kvp.Value)
						End If
					Next
					Dim lstDBColumns = dicDBColumnMapping.Values.ToList
					Dim lstPropNames = dicDBColumnMapping.Keys.ToList

					Sb.Append("insert into " & DA.GetTableName(DBName, TableName))
					Sb.Append(" ([" & String.Join("], [", lstDBColumns) & "])")
					Sb.Append(" values (@" & String.Join(", @", lstPropNames) & ")")

					_SQLInsertString = Sb.ToString
				End If

				Return _SQLInsertString
			End Get
		End Property

		Private ReadOnly Property SQLSelectString As String
			Get
				If String.IsNullOrEmpty(_SQLSelectString) Then
					Dim Sb As New StringBuilder
					Dim dicDBColumnMapping As New Dictionary(Of String, String)

					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains(kvp.Key) Then
							dicDBColumnMapping.Add(kvp.Key, kvp.Value)
						End If
					Next

					' Produces items like "FirmenZBed.[Nummer] as [FirmenZBedNummer]", the alias
					' names that CreateEntityFromDataReader searches for.
					Sb.Append("select ")
					For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
						Sb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
					Next
					' Cuts the ", " left after the last select item.
					Sb.Remove(Sb.Length - 2, 2)
					Sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

					_SQLSelectString = Sb.ToString
				End If

				Return _SQLSelectString
			End Get
		End Property

		Private ReadOnly Property SQLUpdateString As String
			Get
				If String.IsNullOrEmpty(_SQLUpdateString) Then
					Dim Sb As New StringBuilder
					Dim dicDBColumnMapping As New Dictionary(Of String, String)

					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains(kvp.Key) Then
							dicDBColumnMapping.Add(kvp.Key, kvp.Value)
						End If
					Next

					' Only the set list is cached. Update appends its where clause to a copy on
					' each call.
					Sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
					For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
						Sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
					Next
					' Cuts the ", " left after the last assignment.
					Sb.Remove(Sb.Length - 2, 2)

					_SQLUpdateString = Sb.ToString
				End If

				Return _SQLUpdateString
			End Get
		End Property

		''' <summary>
		''' Left(DBName, 6) keeps all of "Firmen", and Left(TableName, 6) keeps all of "ZBed", so
		''' the alias is "FirmenZBed".
		''' </summary>
		Friend Shared ReadOnly Property TableAlias As String
			Get
				Return Left(DBName, 6) & Left(TableName, 6)
			End Get
		End Property

		Public Shared ReadOnly Property TableName As String
			Get
				Return "ZBed"
			End Get
		End Property

#End Region ' Properties

#Region "Events"

#Region "Privates"

		''' <summary>
		''' Clearing all three caches makes the next SQL access rebuild them with the current
		''' filter, so SQL and CreateParamsDictFromEntity stay in step.
		''' </summary>
		Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
			_SQLInsertString = String.Empty
			_SQLSelectString = String.Empty
			_SQLUpdateString = String.Empty
		End Sub

#End Region ' Privates

#End Region ' Events

#Region "Constructor"

		Public Sub New(pDA As Common.VB.Classes.DataAccess)
			_DA = pDA

			' Removing before adding keeps the handler attached at most once.
			RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
			AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		End Sub

#End Region ' Constructor

#Region "Methods"

		''' <summary>
		''' Shared so that it can be passed to DA.DBSelect as the row factory. A property whose
		''' aliased column is missing, for example one excluded by the filter, keeps the entity's
		''' default value.
		''' </summary>
		Friend Shared Function [CreateEntityFromDataReader](pDataReader As IDataReader) As Zahlungsbedingung
			Dim lstDBCols = (From j In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(j)).ToList
			Dim idx As Integer
			Dim zahlungsbedingung = New Entities.Zahlungsbedingung
			With zahlungsbedingung
				idx = lstDBCols.IndexOf(TableAlias & "Nummer")
				If idx >= 0 Then .Nummer = DataAccess.CInt(pDataReader(idx))
				idx = lstDBCols.IndexOf(TableAlias & "Zeitraum1")
				If idx >= 0 Then .Zeitraum1 = DataAccess.CInt(pDataReader(idx))
				idx = lstDBCols.IndexOf(TableAlias & "Skonto")
				If idx >= 0 Then .Skonto = DataAccess.CDbl(pDataReader(idx))
				idx = lstDBCols.IndexOf(TableAlias & "Zeitraum2")
				If idx >= 0 Then .Zeitraum2 = DataAccess.CInt(pDataReader(idx))
				idx = lstDBCols.IndexOf(TableAlias & "Text")
				If idx >= 0 Then .Text = DataAccess.CStr(pDataReader(idx))
				idx = lstDBCols.IndexOf(TableAlias & "DATEVNummer")
				If idx >= 0 Then .DATEVNummer = DataAccess.CInt(pDataReader(idx))
			End With

			Return zahlungsbedingung
		End Function

		''' <summary>
		''' Applies the same filter test as the SQL builders, so each @ placeholder in the generated
		''' insert or set list gets a parameter of the same name.
		''' </summary>
		Private Function [CreateParamsDictFromEntity](pEntity As Entities.Zahlungsbedingung) As Dictionary(Of String, Object)
			Dim dicParams As New Dictionary(Of String, Object)
			With dicParams
				If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains("Nummer") Then
					.Add("Nummer", pEntity.Nummer)
				End If
				If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains("Zeitraum1") Then
					.Add("Zeitraum1", pEntity.Zeitraum1)
				End If
				If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains("Skonto") Then
					.Add("Skonto", pEntity.Skonto)
				End If
				If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains("Zeitraum2") Then
					.Add("Zeitraum2", pEntity.Zeitraum2)
				End If
				If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains("Text") Then
					.Add("Text", pEntity.Text)
				End If
				If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains("DATEVNummer") Then
					.Add("DATEVNummer", pEntity.DATEVNummer)
				End If
			End With

			Return dicParams
		End Function

		Public Sub Delete(ByVal pintNummer As Integer, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where ([Nummer] = @Nummer" & If(pintNummer = 0, " or [Nummer] is null)", ")")

				Dim dicParameters = New Dictionary(Of String, Object)
				dicParameters.Add("Nummer", pintNummer)

				DA.DBNonQuery(DBName, strSQL, dicParameters)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		''' <summary>
		''' Returns the first matching row, or Nothing when there is none or an error occurs. As in
		''' Delete, a key of 0 also matches rows with a null Nummer.
		''' </summary>
		Public Function [GetByNummer](pintNummer As Integer, ByRef prefstrErrMsg As String) As Zahlungsbedingung
			Dim strAddSQL As String
			Dim List As List(Of Zahlungsbedingung)
			Dim dicParams = New Dictionary(Of String, Object)
			GetByNummer = Nothing

			prefstrErrMsg = ""

			Try
				' The column is qualified with TableAlias because the cached select names the
				' table "as FirmenZBed".
				strAddSQL = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")

				dicParams.Add("Nummer", pintNummer)

				' GetList catches its own errors and writes them to prefstrErrMsg, returning an
				' empty list, so List is never Nothing here.
				List = GetList(strAddSQL, dicParams, prefstrErrMsg)

				If (List.Count > 0) Then
					GetByNummer = List(0)
				End If

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Function

		''' <summary>
		''' pstrAddSQL is appended after the from clause, so it may hold a where or order clause. An
		''' empty string returns all rows.
		''' </summary>
		Private Function [GetList](ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Zahlungsbedingung)
			Dim strSelect As String
			GetList = New List(Of Zahlungsbedingung)

			prefstrErrMsg = ""

			Try
				strSelect = SQLSelectString & " " & pstrAddSQL

				' OfType keeps only Zahlungsbedingung items from what DBSelect returns.
				GetList = DA.DBSelect(DBName, strSelect, pdicParams, AddressOf [CreateEntityFromDataReader], Nothing).OfType(Of Zahlungsbedingung).ToList

			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Function

		''' <summary>
		''' Returns every row with no extra clause and no parameters.
		''' </summary>
		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Zahlungsbedingung)
			GetList = GetList("", Nothing, prefstrErrMsg)
		End Function

		''' <summary>
		''' Writes only the filtered properties, so with a filter set the columns left out get no
		''' value from this insert.
		''' </summary>
		Public Sub Insert(pEntity As Entities.Zahlungsbedingung, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim strSQL = SQLInsertString
				Dim dicParams = CreateParamsDictFromEntity(pEntity)

				DA.DBNonQuery(DBName, strSQL, dicParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

		''' <summary>
		''' Sets only the filtered columns and identifies the row by pEntity.Nummer. A Nummer of 0
		''' also updates rows where Nummer is null.
		''' </summary>
		Public Sub Update(pEntity As Entities.Zahlungsbedingung, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim strSQL = SQLUpdateString
				' The SQL has no where clause of its own, so this is appended on every call.
				' @Nummer comes from CreateParamsDictFromEntity, or is added below when the
				' filter leaves "Nummer" out.
				strSQL &= " where ([Nummer] = @Nummer" & If(pEntity.Nummer = 0, " or [Nummer] is null)", ")")

				Dim dicParams = CreateParamsDictFromEntity(pEntity)
				If Not dicParams.ContainsKey("Nummer") Then dicParams.Add("Nummer", pEntity.Nummer)

				DA.DBNonQuery(DBName, strSQL, dicParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

#End Region ' Methods

	End Class

End Namespace
