' Reads and writes a single-row address table named "Adressen" in the "Firmen" database,
' converting rows to and from FirmenAdresse entities. The insert, select and update SQL is built
' on first use from DBColumnMapping, limited by PropertiesFilter, and cached per instance. Any
' change to the filter clears those caches. Reads go through GetList to DA.DBSelect, which calls
' CreateEntityFromDataReader and expects the alias-prefixed column names that the select string
' produces. Every public method catches its exceptions and returns the text through a ByRef
' message, which is empty on success.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

Public Class FirmenAdresseRepository

#Region "CodeGen: DA Instance"
	''' <summary>
	''' Assigned only in the constructor. Every query runs through this DataAccess instance.
	''' </summary>
	Private _DA As DataAccess

	Private ReadOnly Property DA As DataAccess
		Get
			Return _DA
		End Get
	End Property
#End Region

#Region "DB & Table defs"

	Public Shared ReadOnly Property DBName As String
		Get
			Return "Firmen"
		End Get
	End Property
	Public Shared ReadOnly Property TableName As String
		Get
			Return "Adressen"
		End Get
	End Property

	''' <summary>
	''' Built on first access and shared by all instances. Each key is both the entity property name
	''' and the SQL parameter name, and each value is the column name. In this table every pair is
	''' identical.
	''' </summary>
	Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
	Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
		Get
			If IsNothing(_DBColumnMapping) Then
				_DBColumnMapping = New Dictionary(Of String, String)
				With _DBColumnMapping

					.Add("Anrede", "Anrede")
					.Add("Name1", "Name1")
					.Add("Name2", "Name2")
					.Add("Name3", "Name3")
					.Add("Name4", "Name4")
					.Add("Straße", "Straße")
					.Add("PLZ", "PLZ")
					.Add("Ort", "Ort")
					.Add("PPLZ", "PPLZ")
					.Add("Postfach", "Postfach")
					.Add("Werbezeilen1", "Werbezeilen1")
					.Add("Werbezeilen2", "Werbezeilen2")
					.Add("Briefkopf", "Briefkopf")
					.Add("Brieffuß", "Brieffuß")
					.Add("BriefkopfFolgeseite", "BriefkopfFolgeseite")
					.Add("BrieffußFolgeseite", "BrieffußFolgeseite")
					.Add("UStG13bText", "UStG13bText")
					.Add("HinweisAufbewahrung", "HinweisAufbewahrung")
					.Add("NKZ", "NKZ")
					.Add("BIC", "BIC")
					.Add("IBAN", "IBAN")
					.Add("CreditorID", "CreditorID")
					.Add("BankName", "BankName")
					.Add("Bundesland", "Bundesland")
					.Add("EMail", "EMail")

				End With
			End If

			Return _DBColumnMapping
		End Get
	End Property

	''' <summary>
	''' An empty filter means all mapped columns. Otherwise only names that match DBColumnMapping
	''' keys are used, and unknown names are ignored. The filter affects generated SQL and
	''' parameters, but not which reader columns are read.
	''' </summary>
	Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

	Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
		_SQLInsertString = String.Empty
		_SQLSelectString = String.Empty
		_SQLUpdateString = String.Empty
	End Sub

	Public Sub New(pDA As DataAccess)
		_DA = pDA

		' Removing a handler that was never added does nothing. The removal guarantees the handler
		' is attached exactly once.
		RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
	End Sub


#End Region

#Region "Helper Methods: create entity based on data reader"

	''' <summary>
	''' Shared so it can be passed as a delegate to DA.DBSelect. Each property is looked up under
	''' TableAlias plus its name, for example "FirmenAdressName1". A column missing from the reader
	''' leaves that property at its default, so a filtered select yields partly filled entities.
	''' </summary>
	Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As FirmenAdresse

		' New Integer(FieldCount - 1) {} creates FieldCount elements, and only the index is used
		' to read each column name. Zero fields give an empty list. IndexOf is case-sensitive and
		' returns the first match.
		Dim lFieldList As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList

		Dim lIdx As Integer
		Dim lEntity As New FirmenAdresse
		With lEntity

			lIdx = lFieldList.IndexOf(TableAlias & "Anrede")
			If lIdx >= 0 Then .Anrede = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Name1")
			If lIdx >= 0 Then .Name1 = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Name2")
			If lIdx >= 0 Then .Name2 = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Name3")
			If lIdx >= 0 Then .Name3 = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Name4")
			If lIdx >= 0 Then .Name4 = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Straße")
			If lIdx >= 0 Then .Straße = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "PLZ")
			If lIdx >= 0 Then .PLZ = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Ort")
			If lIdx >= 0 Then .Ort = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "PPLZ")
			If lIdx >= 0 Then .PPLZ = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Postfach")
			If lIdx >= 0 Then .Postfach = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Werbezeilen1")
			If lIdx >= 0 Then .Werbezeilen1 = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Werbezeilen2")
			If lIdx >= 0 Then .Werbezeilen2 = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Briefkopf")
			If lIdx >= 0 Then .Briefkopf = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Brieffuß")
			If lIdx >= 0 Then .Brieffuß = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "BriefkopfFolgeseite")
			If lIdx >= 0 Then .BriefkopfFolgeseite = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "BrieffußFolgeseite")
			If lIdx >= 0 Then .BrieffußFolgeseite = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "UStG13bText")
			If lIdx >= 0 Then .UStG13bText = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "HinweisAufbewahrung")
			If lIdx >= 0 Then .HinweisAufbewahrung = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "NKZ")
			If lIdx >= 0 Then .NKZ = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "BIC")
			If lIdx >= 0 Then .BIC = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "IBAN")
			If lIdx >= 0 Then .IBAN = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "CreditorID")
			If lIdx >= 0 Then .CreditorID = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "BankName")
			If lIdx >= 0 Then .BankName = DataAccess.CStr((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "Bundesland")
			' Bundesland is the only field converted with DataAccess.CInt. All other fields use
			' DataAccess.CStr.
			If lIdx >= 0 Then .Bundesland = DataAccess.CInt((pDataReader.Item(lIdx)))
			lIdx = lFieldList.IndexOf(TableAlias & "EMail")
			If lIdx >= 0 Then .EMail = DataAccess.CStr((pDataReader.Item(lIdx)))

		End With
		Return lEntity

	End Function

	Private Function CreateParamsDictFromEntity(pEntity As FirmenAdresse) As Dictionary(Of String, Object)

		Dim lParams As New Dictionary(Of String, Object)
		With lParams

			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Anrede") Then .Add("Anrede", pEntity.Anrede)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name1") Then .Add("Name1", pEntity.Name1)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name2") Then .Add("Name2", pEntity.Name2)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name3") Then .Add("Name3", pEntity.Name3)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name4") Then .Add("Name4", pEntity.Name4)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Straße") Then .Add("Straße", pEntity.Straße)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PLZ") Then .Add("PLZ", pEntity.PLZ)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ort") Then .Add("Ort", pEntity.Ort)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PPLZ") Then .Add("PPLZ", pEntity.PPLZ)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Postfach") Then .Add("Postfach", pEntity.Postfach)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen1") Then .Add("Werbezeilen1", pEntity.Werbezeilen1)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen2") Then .Add("Werbezeilen2", pEntity.Werbezeilen2)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Briefkopf") Then .Add("Briefkopf", pEntity.Briefkopf)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Brieffuß") Then .Add("Brieffuß", pEntity.Brieffuß)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BriefkopfFolgeseite") Then .Add("BriefkopfFolgeseite", pEntity.BriefkopfFolgeseite)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BrieffußFolgeseite") Then .Add("BrieffußFolgeseite", pEntity.BrieffußFolgeseite)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UStG13bText") Then .Add("UStG13bText", pEntity.UStG13bText)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HinweisAufbewahrung") Then .Add("HinweisAufbewahrung", pEntity.HinweisAufbewahrung)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NKZ") Then .Add("NKZ", pEntity.NKZ)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BIC") Then .Add("BIC", pEntity.BIC)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IBAN") Then .Add("IBAN", pEntity.IBAN)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CreditorID") Then .Add("CreditorID", pEntity.CreditorID)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BankName") Then .Add("BankName", pEntity.BankName)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bundesland") Then .Add("Bundesland", pEntity.Bundesland)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EMail") Then .Add("EMail", pEntity.EMail)

		End With

		Return lParams

	End Function
	''' <summary>
	''' Joins the first six characters of each name: "Firmen" and "Adress" give "FirmenAdress". The
	''' select string uses this for the table alias and the column-alias prefix, and the reader
	''' lookup uses it too.
	''' </summary>
	Friend Shared ReadOnly Property TableAlias As String
		Get
			Return Left(DBName, 6) & Left(TableName, 6)
		End Get
	End Property

#End Region

	''' <summary>
	''' An empty string marks the statement as not yet built. It is reset by the filter's
	''' CollectionChanged handler.
	''' </summary>
	Private _SQLInsertString As String = ""
	Private ReadOnly Property SQLInsertString As String
		Get
			If String.IsNullOrEmpty(_SQLInsertString) Then
				Dim lSQL As New System.Text.StringBuilder

				Dim lFilteredList As New Dictionary(Of String, String)
				For Each pair In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
						lFilteredList.Add(pair.Key, pair.Value)
					End If
				Next

				' The Keys and Values of one Dictionary enumerate in matching order, so column i
				' lines up with parameter i.
				Dim lColList As List(Of String) = lFilteredList.Values.ToList
				Dim lParamList As List(Of String) = lFilteredList.Keys.ToList

				lSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
				' Square brackets quote column names such as "Straße". With the filter {"Ort",
				' "PLZ"}, the mapping order gives ([PLZ], [Ort]) values (@PLZ, @Ort).
				lSQL.Append(" ([" & String.Join("], [", lColList) & "])")
				lSQL.Append(" values (@" & String.Join(", @", lParamList) & ")")

				_SQLInsertString = lSQL.ToString
			End If
			Return _SQLInsertString
		End Get
	End Property
	Private _SQLSelectString As String = ""
	Private ReadOnly Property SQLSelectString As String
		Get
			If String.IsNullOrEmpty(_SQLSelectString) Then
				Dim lSQL As New System.Text.StringBuilder

				Dim lFilteredList As New Dictionary(Of String, String)
				For Each pair In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
						lFilteredList.Add(pair.Key, pair.Value)
					End If
				Next

				lSQL.Append("select ")
				For Each pair In lFilteredList
					' Each column is aliased with the TableAlias prefix, for example
					' FirmenAdress.[PLZ] as [FirmenAdressPLZ]. CreateEntityFromDataReader looks up
					' exactly these names.
					lSQL.Append(TableAlias & ".[" & pair.Value & "] as [" & TableAlias & pair.Key & "], ")
				Next
				' Drops the trailing ", " left by the loop.
				lSQL.Remove(lSQL.Length - 2, 2)
				' The table is aliased as TableAlias so the column references above resolve. Text
				' that GetList appends can also refer to this alias.
				lSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

				_SQLSelectString = lSQL.ToString
			End If
			Return _SQLSelectString
		End Get
	End Property
	Private _SQLUpdateString As String = ""
	Private ReadOnly Property SQLUpdateString As String
		Get
			If String.IsNullOrEmpty(_SQLUpdateString) Then
				Dim lSQL As New System.Text.StringBuilder

				Dim lFilteredList As New Dictionary(Of String, String)
				For Each pair In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
						lFilteredList.Add(pair.Key, pair.Value)
					End If
				Next

				' No where clause is added, so every row in the table receives the values. This
				' matches Insert, which allows only one row.
				lSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
				For Each pair In lFilteredList
					lSQL.Append("[" & pair.Value & "]=@" & pair.Key & ", ")
				Next
				' Drops the trailing ", " after the last assignment.
				lSQL.Remove(lSQL.Length - 2, 2)

				_SQLUpdateString = lSQL.ToString
			End If
			Return _SQLUpdateString
		End Get
	End Property

#Region "CodeGen: CRUD Functions"

	''' <summary>
	''' Removes all rows without parameters. Afterwards Insert is allowed again.
	''' </summary>
	Public Sub Delete(ByRef prefstrErrMsg As String)

		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = "delete from " & DA.GetTableName(DBName, TableName)
			DA.DBNonQuery(DBName, lstrSQL, Nothing)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try

	End Sub

	''' <summary>
	''' pstrAddSQL is appended after a space to the cached select, and pdicParams supplies its
	''' parameters. On failure the result is an empty list and the message is set. OfType keeps only
	''' FirmenAdresse results from the reader callback.
	''' </summary>
	Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of FirmenAdresse)

		Dim lList As New List(Of FirmenAdresse)

		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = SQLSelectString & " " & pstrAddSQL

			Dim lListRes = DA.DBSelect(DBName, lstrSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of FirmenAdresse).ToList
			lList = lListRes
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try
		Return lList

	End Function

	''' <summary>
	''' Returns all rows with no extra clause.
	''' </summary>
	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of FirmenAdresse)
		Return GetList("", Nothing, prefstrErrMsg)
	End Function


	''' <summary>
	''' Inserts only when the table is empty.
	''' </summary>
	Public Sub Insert(pEntity As FirmenAdresse, ByRef prefstrErrMsg As String)

		prefstrErrMsg = ""
		Try

			' Counts the existing rows first. Any count above zero throws, and the German message
			' is returned through prefstrErrMsg.
			Dim lCount As Integer = DataAccess.CInt(DA.DBScalar(DBName, "select count(*) from " & DA.GetTableName(DBName, TableName), Nothing))
			If lCount > 0 Then
				Throw New InvalidOperationException("Der Tabelle " & DBName & "_" & TableName & " darf nur ein einziger Datensatz hinzugefügt werden.")
			End If

			Dim lstrSQL As String = SQLInsertString
			' With a non-empty filter, only filtered columns are inserted, and the others take
			' whatever the database supplies for omitted columns.
			Dim ldicPara As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			DA.DBNonQuery(DBName, lstrSQL, ldicPara)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try

	End Sub

	''' <summary>
	''' Overwrites the filtered columns of every row with the entity's values. An empty filter
	''' writes all 25 mapped columns.
	''' </summary>
	Public Sub Update(pEntity As FirmenAdresse, ByRef prefstrErrMsg As String)

		prefstrErrMsg = ""
		Try
			Dim lstrSQL As String = SQLUpdateString
			Dim ldicPara As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			DA.DBNonQuery(DBName, lstrSQL, ldicPara)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try

	End Sub

	''' <summary>
	''' Returns the first row, or Nothing when the table is empty or reading fails.
	''' </summary>
	Public Function [Get](ByRef prefstrErrMsg As String) As FirmenAdresse

		Dim lEntity As FirmenAdresse = Nothing

		prefstrErrMsg = ""
		Try
			' GetList catches its own errors and writes them to the same ByRef message, so a
			' failed read reaches the caller here as an empty list with the message set.
			Dim lList As List(Of FirmenAdresse) = GetList("", Nothing, prefstrErrMsg)
			If lList.Count > 0 Then
				lEntity = lList(0)
			End If
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try
		Return lEntity

	End Function

#End Region


End Class

End Namespace
