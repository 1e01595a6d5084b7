' Reads and writes Transmit rows of the Velvelor database through a DataAccess object and maps
' them to VelvelorTransmit entities. Insert, select and update statements are built lazily from
' DBColumnMapping, narrowed by PropertiesFilter, and cached until the filter changes.
' CreateParamsDictFromEntity applies the same filter, so the parameters line up with the columns.
' Select results are read back by CreateEntityFromDataReader using column aliases prefixed with
' TableAlias. Kunde passes through Cryptography.Coding.Encrypt on the way in and through Decrypt
' on the way out. Public methods catch exceptions and report them through the ByRef message, which
' is left empty on success.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.String
Imports System.Text
Imports System.Threading
Imports Common.VB.Classes


Namespace Common.VB.Data.Repositories
Public Class VelvelorTransmitRepository
#Region "Classlevel members"
	''' <summary>
	''' Key handed to both Encrypt and Decrypt for Kunde; reading needs the same key that was used
	''' for writing.
	''' </summary>
	Friend Const CODING_KEY_DB As String = "<DB_CODING_KEY>"
	Private _DA As DataAccess
	''' <summary>
	''' Shared map from entity property name to database column name, filled on first access. Its
	''' keys are the names that PropertiesFilter and the SQL parameters use.
	''' </summary>
	Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    .Add("RecordNr", "RecordNr")
                    .Add("Kunde", "Kunde")
                    .Add("GUID", "GUID")
                    .Add("WebDatum", "WebDatum")
                    .Add("LfdNr", "LfdNr")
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
	''' Names of the properties to read and write; an empty collection means all of them. Entries
	''' must match DBColumnMapping keys, and any change clears the cached SQL through the handler
	''' wired in the constructor.
	''' </summary>
	Private _PropertiesFilter As New ObservableCollection(Of String)
	Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
		Get
			Return _PropertiesFilter
		End Get
	End Property
	Private _SQLInsertString As String = ""
	Private ReadOnly Property SQLInsertString As String
		Get
			' The statement is built once and reused until the filter changes. RecordNr is never
			' inserted. Column and parameter lists come from the same dictionary, so they stay in
			' matching order. With no filter the statement reads insert into <table> ([Kunde],
			' [GUID], [WebDatum], [LfdNr]) values (@Kunde, @GUID, @WebDatum, @LfdNr).
			If String.IsNullOrEmpty(_SQLInsertString) Then
				Dim strbSQLInsertString As StringBuilder = New StringBuilder

				Dim dicFilteredColumns As New Dictionary(Of String, String)
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
						dicFilteredColumns.Add(kvp.Key, kvp.Value)
					End If
				Next
				dicFilteredColumns.Remove("RecordNr")

				Dim listDBColumnNames As List(Of String) = dicFilteredColumns.Values.ToList
				Dim listPropertyNames As List(Of String) = dicFilteredColumns.Keys.ToList

				strbSQLInsertString.Append("insert into " & DA.GetTableName(DBName, TableName))
				strbSQLInsertString.Append(" ([" & Join("], [", listDBColumnNames) & "])")
				strbSQLInsertString.Append(" values (@" & Join(", @", listPropertyNames) & ")")

				_SQLInsertString = strbSQLInsertString.ToString
			End If

			Return _SQLInsertString
		End Get
	End Property
	Private _SQLSelectString As String = ""
	Private ReadOnly Property SQLSelectString As String
		Get
			If String.IsNullOrEmpty(_SQLSelectString) Then
				Dim strbSQLSelectString As StringBuilder = New StringBuilder

				Dim dicFilteredColumns As New Dictionary(Of String, String)
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
						dicFilteredColumns.Add(kvp.Key, kvp.Value)
					End If
				Next

				strbSQLSelectString.Append("select ")
				For Each kvp As KeyValuePair(Of String, String) In dicFilteredColumns
					' Each column gets an alias made of TableAlias plus the property name, for
					' example VelvelTransm.[Kunde] as [VelvelTransmKunde].
					' CreateEntityFromDataReader looks fields up by exactly these aliases.
					strbSQLSelectString.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
				Next
				strbSQLSelectString.Remove(strbSQLSelectString.Length - 2, 2)
				strbSQLSelectString.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

				_SQLSelectString = strbSQLSelectString.ToString
			End If

			Return _SQLSelectString
		End Get
	End Property
	Private _SQLUpdateString As String = ""
	Private ReadOnly Property SQLUpdateString As String
		Get
			If String.IsNullOrEmpty(_SQLUpdateString) Then
				Dim strbSQLUpdateString As StringBuilder = New StringBuilder

				Dim dicFilteredColumns As New Dictionary(Of String, String)
				For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
					If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
						dicFilteredColumns.Add(kvp.Key, kvp.Value)
					End If
				Next
				' RecordNr is kept out of the SET list because Update uses it in its WHERE clause.
				dicFilteredColumns.Remove("RecordNr")

				strbSQLUpdateString.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
				For Each kvp As KeyValuePair(Of String, String) In dicFilteredColumns
					strbSQLUpdateString.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
				Next
				strbSQLUpdateString.Remove(strbSQLUpdateString.Length - 2, 2)

				_SQLUpdateString = strbSQLUpdateString.ToString
			End If

			Return _SQLUpdateString
		End Get
	End Property
	''' <summary>
	''' Takes the first six characters of each name, so "Velvelor" and "Transmit" give VelvelTransm,
	''' used as both the table alias and the column-alias prefix.
	''' </summary>
	Friend Shared ReadOnly Property TableAlias As String
		Get
			Return Left(DBName, 6) & Left(TableName, 6)
		End Get
	End Property
	Public Shared ReadOnly Property TableName As String
		Get
			Return "Transmit"
		End Get
	End Property
#End Region 'Classlevel members

#Region "Methods"
	''' <summary>
	''' Clearing the caches makes the next use of each SQL property rebuild it with the new filter.
	''' </summary>
	Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
		_SQLInsertString = String.Empty
		_SQLSelectString = String.Empty
		_SQLUpdateString = String.Empty
	End Sub
	Public Sub New(pDA As DataAccess)
		_DA = pDA
		RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
	End Sub
	Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Data.Entities.VelvelorTransmit
		' Collects the result column names in order, so positions can be found with IndexOf. A
		' field absent from the result, such as one that was filtered out, keeps the entity's
		' default.
		Dim listFieldNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
		Dim i As Integer
		Dim Entity As New Data.Entities.VelvelorTransmit

		With Entity
			i = listFieldNames.IndexOf(TableAlias & "RecordNr")
			If i >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(i))
			i = listFieldNames.IndexOf(TableAlias & "Kunde")
			' Kunde is still in stored form here; GetList decrypts it afterwards.
			If i >= 0 Then .Kunde = DataAccess.CStr(pDataReader(i))
			i = listFieldNames.IndexOf(TableAlias & "GUID")
			If i >= 0 Then .GUID = DataAccess.CStr(pDataReader(i))
			i = listFieldNames.IndexOf(TableAlias & "WebDatum")
			If i >= 0 Then .WebDatum = DataAccess.CInt(pDataReader(i))
			i = listFieldNames.IndexOf(TableAlias & "LfdNr")
			If i >= 0 Then .LfdNr = DataAccess.CInt(pDataReader(i))
		End With

		Return Entity
	End Function
	''' <summary>
	''' Parameter names equal property names, matching the @ placeholders built from DBColumnMapping
	''' keys. Only filtered properties are added, and Kunde is encrypted before it is sent.
	''' </summary>
	Private Function CreateParamsDictFromEntity(pEntity As Data.Entities.VelvelorTransmit) As Dictionary(Of String, Object)
		Dim dicParams As New Dictionary(Of String, Object)

		With dicParams
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kunde") Then
				.Add("Kunde", Cryptography.Coding.Encrypt(pEntity.Kunde, CODING_KEY_DB))
			End If
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GUID") Then .Add("GUID", pEntity.GUID)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WebDatum") Then .Add("WebDatum", pEntity.WebDatum)
			If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LfdNr") Then .Add("LfdNr", pEntity.LfdNr)
		End With

		Return dicParams
	End Function
	Public Sub Delete(pintRecordNr As Integer,
					  ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try

			' Ignores PropertiesFilter and the cached statements; it matches rows by RecordNr
			' only.
			Dim sqlDelete As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)
			DA.DBNonQuery(DBName, sqlDelete, dicParams)

		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub
	Public Function GetByRecordNr(pintRecordNr As Integer,
								  ByRef prefstrErrMsg As String) As Data.Entities.VelvelorTransmit
		Dim Entity As Data.Entities.VelvelorTransmit = Nothing
		prefstrErrMsg = ""

		Try

			Dim sqlAdd As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("RecordNr", pintRecordNr)
			' GetList catches its own errors, fills prefstrErrMsg and returns an empty list.
			' Failure and no match therefore both leave Entity as Nothing, and callers tell them
			' apart by the message.
			Dim listEntities As List(Of Data.Entities.VelvelorTransmit) = GetList(sqlAdd, dicParams, prefstrErrMsg)
			If listEntities.Count > 0 Then Entity = listEntities.Item(0)

		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return Entity
	End Function
	Private Function GetList(pstrAddSQL As String,
							 pdicParams As Dictionary(Of String, Object),
							 ByRef prefstrErrMsg As String) As List(Of Data.Entities.VelvelorTransmit)
		Dim listEntities As New List(Of Data.Entities.VelvelorTransmit)
		prefstrErrMsg = ""

		Try

			' pstrAddSQL is appended after the FROM clause and must refer to columns through
			' TableAlias, as the where clause in GetByRecordNr does.
			Dim sqlSelect As String = SQLSelectString & " " & pstrAddSQL
			' The reader callback builds one entity per row; the default CancellationToken passed
			' here is never cancelled.
			Dim listObjects As List(Of Object) = DA.DBSelect(DBName, sqlSelect, pdicParams, AddressOf CreateEntityFromDataReader, New CancellationToken)
			Dim listEntitiesTmp As List(Of Data.Entities.VelvelorTransmit) = listObjects.OfType(Of Data.Entities.VelvelorTransmit).ToList

			' Kunde is decrypted only when it was selected; otherwise it keeps its empty default.
			If PropertiesFilter.Count = 0 Or PropertiesFilter.Contains("Kunde") Then
				For Each Entity As Data.Entities.VelvelorTransmit In listEntitiesTmp
					Entity.Kunde = Cryptography.Coding.Decrypt(Entity.Kunde, CODING_KEY_DB)
				Next
			End If

			' Assigned only after decryption finishes, so an exception leaves the caller an empty
			' list rather than partly decrypted entities.
			listEntities = listEntitiesTmp

		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try

		Return listEntities
	End Function
	Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Data.Entities.VelvelorTransmit)
		Return GetList("", Nothing, prefstrErrMsg)
	End Function
	Public Sub Insert(pEntity As Data.Entities.VelvelorTransmit,
					  ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try

			Dim sqlInsert As String = SQLInsertString
			Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			' RecordNr is dropped to match the insert statement, which has no @RecordNr
			' placeholder.
			dicParams.Remove("RecordNr")
			DA.DBNonQuery(DBName, sqlInsert, dicParams)

		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub
	Public Sub Update(pEntity As Data.Entities.VelvelorTransmit,
					  ByRef prefstrErrMsg As String)
		prefstrErrMsg = ""

		Try

			Dim sqlUpdate As String = SQLUpdateString & " where [RecordNr] = @RecordNr"
			Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
			dicParams.Remove("RecordNr")
			' The copy holds the SET values first and RecordNr last, the order the placeholders
			' appear in sqlUpdate. RecordNr is added even when the filter excludes it, because the
			' WHERE clause always needs it.
			Dim dicParams_ As New Dictionary(Of String, Object)
			dicParams.ToList.ForEach(Sub(kvp) dicParams_.Add(kvp.Key, kvp.Value))
			dicParams_.Add("RecordNr", pEntity.RecordNr)
			DA.DBNonQuery(DBName, sqlUpdate, dicParams_)

		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
		End Try
	End Sub
#End Region 'Methods

#Region "Functions (to be replace by Methods)"
	''' <summary>
	''' Returns the first row of the whole table, with no condition or ordering, or Nothing when the
	''' table is empty or the read fails.
	''' </summary>
	Public Function [Get](ByRef prefstrErrMsg As String) As Data.Entities.VelvelorTransmit
		Dim Entity As Data.Entities.VelvelorTransmit = Nothing
		prefstrErrMsg = ""

		Try

			Dim listEntities As List(Of Data.Entities.VelvelorTransmit) = GetList("", Nothing, prefstrErrMsg)
			If listEntities.Count > 0 Then Entity = listEntities.Item(0)

		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try

		Return Entity
	End Function
#End Region 'Functions (to be replace by Methods)

End Class 'VelvelorTransmitRepository
End Namespace
