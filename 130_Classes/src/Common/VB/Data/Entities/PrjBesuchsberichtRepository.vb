' Builds and runs SQL against the Besuchsbericht table of the Projek database through DataAccess,
' and maps result rows to PrjBesuchsbericht entities. The insert, select and update statements are
' generated on first use from the shared column mapping, restricted to the names in
' PropertiesFilter when it has entries, and cached per instance. Any change to the filter clears
' all three caches, so the next access rebuilds them. Reads pass through the private GetList,
' which appends an optional where clause to the cached select and hands CreateEntityFromDataReader
' to DA.DBSelect. Each public operation resets a ByRef error message to an empty string and fills
' it from any caught exception.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports Common.VB.Classes
Imports Common.VB.Interfaces
Imports System.Runtime.InteropServices

Namespace Common.VB.Data.Entities
Public Class PrjBesuchsberichtRepository

#Region "Fields"

    ''' <summary>
    ''' Supplied by the constructor; every statement is run through it, and it also resolves the
    ''' full table name.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' Property names that limit which columns the generated statements and parameter dictionaries
    ''' use; an empty collection means all mapped columns.
    ''' </summary>
    Private _PropertiesFilter As New ObservableCollection(Of String)
    ''' <summary>
    ''' Shared across instances and built on first access. The key is the entity-side name, used as
    ''' the SQL parameter name and select alias suffix; the value is the database column name.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Statement caches; an empty string means the statement must be rebuilt on next access.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""

#End Region

#Region "Properties"

    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' Filled only once, so all instances see the same thirteen entries in this insertion
            ' order, which fixes the column order of the generated SQL.
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    .Add("PrjNr", "PrjNr")
                    .Add("Mitarbeiter", "Mitarbeiter")
                    .Add("TerminDatum", "TerminDatum")
                    .Add("TerminUhrzeit", "TerminUhrzeit")
                    .Add("Information", "Information")
                    .Add("Notizen", "Notizen")
                    .Add("Erfassungsdatum", "Erfassungsdatum")
                    .Add("BearbeitetAm", "BearbeitetAm")
                    .Add("BearbeitetVon", "BearbeitetVon")
                    .Add("RecordNr", "RecordNr")
                    .Add("NurUebernahme", "NurUebernahme")
                    .Add("AngelegtAm", "AngelegtAm")
                    .Add("AngelegtVon", "AngelegtVon")
                End With
            End If
            Return _DBColumnMapping
        End Get
    End Property

    Public Shared ReadOnly Property DBName As String
        Get
            ' Passed to DataAccess both to resolve the table name and to choose the database on
            ' each call.
            Return "Projek"
        End Get
    End Property

    Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property

Private ReadOnly Property SQLInsertString As String
    Get
        ' Built lazily so the current PropertiesFilter is applied; the filter's change handler
        ' empties this cache.
        If String.IsNullOrEmpty(_SQLInsertString) Then
            Dim sbSql As New Text.StringBuilder
            Dim dicCols As New Dictionary(Of String, String)
            ' generate column and paramter list, use only columns of filter list if present
            For Each col In DBColumnMapping
                If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains(col.Key) Then
                    dicCols.Add(col.Key, col.Value)
                End If
            Next
            ' Remove Autoincrement-Colum
            dicCols.Remove("RecordNr")
            ' Columns come from the mapping values and parameter names from its keys, so entry i
            ' of each list refers to the same field.
            Dim lstColumns As List(Of String) = dicCols.Values.ToList
            Dim lstParams As List(Of String) = dicCols.Keys.ToList

            sbSql.Append("insert into " & DA.GetTableName(DBName, TableName))
            ' insert column names
            sbSql.Append(" (" & "[" & String.Join("], [", lstColumns) & "]" & ")")
            ' Parameter names must match the keys produced by CreateParamsDictFromEntity, e.g.
            ' column [Mitarbeiter] pairs with @Mitarbeiter.
            sbSql.Append(" values " & "(" & "@" & String.Join(", @", lstParams) & ")")

            _SQLInsertString = sbSql.ToString
        End If
        Return _SQLInsertString
    End Get
End Property

Private ReadOnly Property SQLSelectString As String
    Get
        If String.IsNullOrEmpty(_SQLSelectString) Then
            Dim sbSql As New Text.StringBuilder
            Dim dicCols As New Dictionary(Of String, String)
            ' generate column list, use only columns of filter list if present
            For Each col In DBColumnMapping
                ' Unlike insert and update, RecordNr stays in the select list, so the key is read
                ' back into the entity.
                If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains(col.Key) Then
                    dicCols.Add(col.Key, col.Value)
                End If
            Next
            sbSql.Append("select ")
            For Each col In dicCols
                ' Each column is aliased as the table alias followed by the key, e.g.
                ' ProjekBesuch.[PrjNr] as [ProjekBesuchPrjNr]; CreateEntityFromDataReader looks
                ' fields up by exactly these aliases.
                sbSql.Append(TableAlias & ".[" & col.Value & "]" & " as " & "[" & TableAlias & col.Key & "], ")
            Next
            ' Drops the trailing ", " left by the last column.
            sbSql.Remove(sbSql.Length - 2, 2)
            ' The table is aliased so callers' where clauses can refer to columns as
            ' alias.[Column].
            sbSql.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
            _SQLSelectString = sbSql.ToString
        End If
        Return _SQLSelectString
    End Get
End Property

Private ReadOnly Property SQLUpdateString As String
    Get
        ' Produces only the set part; Update appends the where clause on RecordNr.
        If String.IsNullOrEmpty(_SQLUpdateString) Then
            Dim sbSql As New Text.StringBuilder
            Dim dicCols As New Dictionary(Of String, String)
            ' generate column list, use only columns of filter list if present
            For Each col In DBColumnMapping
                If (PropertiesFilter.Count = 0) OrElse PropertiesFilter.Contains(col.Key) Then
                    dicCols.Add(col.Key, col.Value)
                End If
            Next
            ' Remove Autoincrement-Colum
            dicCols.Remove("RecordNr")
            sbSql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
            For Each col In dicCols
                sbSql.Append("[" & col.Value & "]=" & "@" & col.Key & ", ")
            Next
            ' Drops the trailing ", " after the last assignment.
            sbSql.Remove(sbSql.Length - 2, 2)
            _SQLUpdateString = sbSql.ToString
        End If
        Return _SQLUpdateString
    End Get
End Property
Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Takes the first six characters of each name: "Projek" and "Besuch" give
            ' "ProjekBesuch".
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Besuchsbericht"
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Clears all three cached statements so the next access rebuilds them with the new filter.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

    Public Sub New(pDA As DataAccess)
        _DA = pDA
        ' Removing first keeps the handler subscribed only once.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Me.Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Me.Evt_PropertiesFilter_CollectionChanged
    End Sub

#End Region

#Region "Methods"

    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As PrjBesuchsbericht
        ' Collects the result's column names in field order; the integer array only supplies
        ' FieldCount indexes to the Select.
        Dim lstFields As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
        Dim i As Integer
        Dim newEntity As New PrjBesuchsbericht
        With newEntity
            ' IndexOf returns -1 when the alias is missing, e.g. for a column left out by
            ' PropertiesFilter, so that property keeps its default value.
            i = lstFields.IndexOf(TableAlias & "PrjNr")
            ' The PrjNr column is stored in the entity's PrjRepNr property.
            If i >= 0 Then .PrjRepNr = DataAccess.CStr(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "Mitarbeiter")
            If i >= 0 Then .Mitarbeiter = DataAccess.CStr(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "TerminDatum")
            If i >= 0 Then .TerminDatum = DataAccess.CDate(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "TerminUhrzeit")
            If i >= 0 Then .TerminUhrzeit = DataAccess.CDate(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "Information")
            If i >= 0 Then .Information = DataAccess.CStr(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "Notizen")
            If i >= 0 Then .Notizen = DataAccess.CStr(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "Erfassungsdatum")
            If i >= 0 Then .Erfassungsdatum = DataAccess.CDate(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "BearbeitetAm")
            If i >= 0 Then .BearbeitetAm = DataAccess.CDate(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "BearbeitetVon")
            If i >= 0 Then .BearbeitetVon = DataAccess.CStr(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "RecordNr")
            ' RecordNr is read as an integer; it is the key used by GetByRecordNr, Update and
            ' Delete.
            If i >= 0 Then .RecordNr = DataAccess.CInt(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "NurUebernahme")
            If i >= 0 Then .NurUebernahme = DataAccess.CBool(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "AngelegtAm")
            If i >= 0 Then .AngelegtAm = DataAccess.CDate(pDataReader.Item(i))
            i = lstFields.IndexOf(TableAlias & "AngelegtVon")
            If i >= 0 Then .AngelegtVon = DataAccess.CStr(pDataReader.Item(i))
        End With

        Return newEntity
    End Function

    ''' <summary>
    ''' Keys must equal the parameter names in the generated insert and update statements; the same
    ''' filter rule keeps both sides in step.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As PrjBesuchsbericht) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)
        With dicParams
            ' PrjNr takes its value from the entity's PrjRepNr property, the reverse of the
            ' mapping in CreateEntityFromDataReader.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjRepNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mitarbeiter") Then .Add("Mitarbeiter", pEntity.Mitarbeiter)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TerminDatum") Then .Add("TerminDatum", pEntity.TerminDatum)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TerminUhrzeit") Then .Add("TerminUhrzeit", pEntity.TerminUhrzeit)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Information") Then .Add("Information", pEntity.Information)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then .Add("Notizen", pEntity.Notizen)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erfassungsdatum") Then .Add("Erfassungsdatum", pEntity.Erfassungsdatum)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then .Add("BearbeitetAm", pEntity.BearbeitetAm)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then .Add("BearbeitetVon", pEntity.BearbeitetVon)
            ' RecordNr is included here but removed again by Insert and Update before execution.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NurUebernahme") Then .Add("NurUebernahme", pEntity.NurUebernahme)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtAm") Then .Add("AngelegtAm", pEntity.AngelegtAm)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtVon") Then .Add("AngelegtVon", pEntity.AngelegtVon)
        End With
        Return dicParams
    End Function

    ''' <summary>
    ''' Deletes by RecordNr alone and does not use PropertiesFilter or the cached statements.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        ' set out params
        prefstrErrMsg = ""
        Try
            ' prepare Params
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                .Add("RecordNr", pintRecordNr)
            End With
            ' execute statement
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            ' On failure the message is returned through the ByRef parameter and no exception
            ' reaches the caller.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As PrjBesuchsbericht
        Dim entResult As PrjBesuchsbericht = Nothing
        ' set out params
        prefstrErrMsg = ""
        Try
            ' prepare Params
            Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                .Add("RecordNr", pintRecordNr)
            End With
            ' get data
            ' function returns only one dataset, use it when function returns no error
            Dim lstResult As List(Of PrjBesuchsbericht) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            ' If GetList failed it has already set the error message and returned an empty list,
            ' so Nothing is returned.
            If lstResult.Count > 0 Then entResult = lstResult.Item(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
        Return entResult
    End Function

    Public Function GetByPrjNr(pstrPrjNr As String, ByRef prefstrErrMsg As String) As PrjBesuchsbericht
        Dim entResult As PrjBesuchsbericht = Nothing
        ' set out params
        prefstrErrMsg = ""
        Try
            ' prepare Params
            Dim strAddSQL As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                .Add("PrjNr", pstrPrjNr)
            End With
            ' get data
            ' function returns only one dataset, use it when function returns no error
            Dim lstResult As List(Of PrjBesuchsbericht) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            ' Only the first matching row is returned; since the statement has no order by clause,
            ' the database decides which row comes first.
            If lstResult.Count > 0 Then entResult = lstResult.Item(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
        Return entResult
    End Function

    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of PrjBesuchsbericht)
        Dim lstResult As New List(Of PrjBesuchsbericht)
        ' set out params
        prefstrErrMsg = ""
        ' get data via DA
        Try
            ' The additional SQL is appended after a space, so it must start with a clause such as
            ' "where".
            Dim sql As String = SQLSelectString & " " & pstrAddSQL
            ' CreateEntityFromDataReader is passed as the row mapper; OfType keeps only
            ' PrjBesuchsbericht results.
            lstResult = DA.DBSelect(DBName, sql, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of PrjBesuchsbericht)().ToList
        Catch ex As Exception
            ' On failure the list created at the start is returned empty.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
        Return lstResult
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of PrjBesuchsbericht)
        ' An empty where clause and no parameters select every row of the table.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    Public Sub Insert(pEntity As PrjBesuchsbericht, ByRef prefstrErrMsg As String)
        ' set out params
        prefstrErrMsg = ""
        Try
            ' prepare sql and take values from entity
            Dim strSQL As String = SQLInsertString
            ' The entity supplies values only for the filtered properties, matching the insert's
            ' parameter list.
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Remove autoincrement Column
            dicParams.Remove("RecordNr")

            ' execute statement
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

    Public Sub Update(pEntity As PrjBesuchsbericht, ByRef prefstrErrMsg As String)
        ' Set out Params
        prefstrErrMsg = ""
        Try
            ' prepare sql and take values from entity
            Dim strSQL As String = SQLUpdateString & " where [RecordNr] = @RecordNr"
            ' Parameters are built under the same filter as the update statement, so each @name in
            ' the set part has a value.
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' remove autoincrementfield
            dicParams.Remove("RecordNr")
            ' add whereparams
            Dim dicWhere As New Dictionary(Of String, Object)
            ' Copies the set parameters into a new dictionary, then adds RecordNr back for the
            ' where clause, so the key takes part only in selecting the row and is never assigned.
            dicParams.ToList.ForEach(Sub(kvp) dicWhere.Add(kvp.Key, kvp.Value))
            dicWhere.Add("RecordNr", pEntity.RecordNr)
            ' execute statement
            DA.DBNonQuery(DBName, strSQL, dicWhere)
        Catch ex As Exception
            ' Errors from building parameters or executing are reported through the ByRef message,
            ' as in the other write methods.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub


#End Region

End Class
End Namespace
