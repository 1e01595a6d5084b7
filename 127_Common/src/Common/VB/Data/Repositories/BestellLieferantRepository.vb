' Reads and writes BestellLieferant records in the table that DataAccess resolves from DBName
' "Bestell" and TableName "Lieferanten". Insert, select and update SQL are generated from the
' shared column mapping, cached per instance and limited to the names in PropertiesFilter. Any
' change to that filter clears the caches so the next access rebuilds them. Reads run the cached
' select plus a caller's where clause and turn each row into an entity through aliased column
' names. Errors are caught and passed back through the ByRef message argument, where an empty
' string means success.
Option Strict On
Option Explicit On

Imports System.Text
Imports System.Runtime.CompilerServices
Imports Common.VB.Classes
Imports Common.VB.Data.Entities


Namespace Common.VB.Data.Repositories
    Public Class BestellLieferantRepository

#Region "Member vars"

        ''' <summary>
        ''' Set once by the constructor; every statement in this class runs through it, and it also
        ''' resolves the physical table name.
        ''' </summary>
        Private _DA As DataAccess
        ''' <summary>
        ''' Shared by all instances and filled on the first read of DBColumnMapping. The key is the
        ''' entity property and parameter name, and the value is the database column name.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region

#Region "Properties"

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Keys and values are identical here, so parameter names and column names coincide. The
        ''' keys are also what PropertiesFilter is matched against and what the select aliases end
        ''' with.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("BestellPosNr", "BestellPosNr")
                        .Add("PosNr", "PosNr")
                        .Add("LieferantNr", "LieferantNr")
                        .Add("LieferNr", "LieferNr")
                        .Add("PreisProEinheit", "PreisProEinheit")
                        .Add("LieferantName", "LieferantName")
                        .Add("LieferDatum", "LieferDatum")
                        .Add("Bevorzugt", "Bevorzugt")
                        .Add("Menge", "Menge")
                        .Add("Angefragt", "Angefragt")
                        .Add("Bestellt", "Bestellt")
                        .Add("Teilmengen", "Teilmengen")
                        .Add("Preiseinheit", "Preiseinheit")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Bestell"
            End Get
        End Property
        ''' <summary>
        ''' An empty collection means all mapped columns are used. Otherwise only the listed names,
        ''' matched exactly against mapping keys, go into the SQL and the parameters. Changing it
        ''' raises CollectionChanged, which clears the cached SQL.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' An empty string marks the statement as not yet built;
        ''' Evt_PropertiesFilter_CollectionChanged resets it to this.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim tmpSB As New StringBuilder
                    Dim tmpDict As New Dictionary(Of String, String)
                    For Each tmpMapEntry In DBColumnMapping
                        ' The same filter test appears in CreateParamsDictFromEntity, which keeps
                        ' the @placeholders and the parameter dictionary in step.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpMapEntry.Key) Then
                            tmpDict.Add(tmpMapEntry.Key, tmpMapEntry.Value)
                        End If
                    Next
                    tmpDict.Remove("RecordNr") ' RecordNr is Identity -> it MUST not be inserted
                    ' Columns and parameter names come from the same dictionary, so the i-th
                    ' column pairs with the i-th parameter. For example, with the filter {"Menge",
                    ' "Bestellt"} the result is "insert into <table> ([Menge], [Bestellt]) values
                    ' (@Menge, @Bestellt)".
                    Dim tmpDBCols As List(Of String) = tmpDict.Values.ToList
                    Dim tmpValueParams As List(Of String) = tmpDict.Keys.ToList
                    tmpSB.Append("insert into " & DA.GetTableName(DBName, TableName))
                    tmpSB.Append(" ([" & String.Join("], [", tmpDBCols) & "])")
                    tmpSB.Append(" values (@" & String.Join(", @", tmpValueParams) & ")")
                    _SQLInsertString = tmpSB.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim tmpSB As New StringBuilder
                    Dim tmpDict As New Dictionary(Of String, String)
                    For Each tmpMapEntry In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpMapEntry.Key) Then
                            tmpDict.Add(tmpMapEntry.Key, tmpMapEntry.Value)
                        End If
                    Next
                    tmpSB.Append("select ")
                    ' Each column gets an alias of TableAlias plus key. For example, Menge becomes
                    ' "BestelLiefer.[Menge] as [BestelLieferMenge]", which is the name
                    ' CreateEntityFromDataReader searches for.
                    For Each tmpMapEntry In tmpDict
                        tmpSB.Append(TableAlias & ".[" & tmpMapEntry.Value & "] as [" & TableAlias & tmpMapEntry.Key & "], ")
                    Next
                    ' Drops the ", " left after the last column.
                    tmpSB.Remove(tmpSB.Length - 2, 2)
                    ' The table is aliased so that where clauses built by callers, such as
                    ' GetByRecordNr, can qualify columns as TableAlias.[column].
                    tmpSB.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = tmpSB.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Built without a where clause; Update appends " where [RecordNr] = @RecordNr" on
                ' each call, so the cached text stays reusable.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim tmpSB As New StringBuilder
                    Dim tmpDict As New Dictionary(Of String, String)
                    For Each tmpMapEntry In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpMapEntry.Key) Then
                            tmpDict.Add(tmpMapEntry.Key, tmpMapEntry.Value)
                        End If
                    Next
                    tmpDict.Remove("RecordNr") ' RecordNr is Identity -> it MUST not be updated
                    tmpSB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each tmpMapEntry In tmpDict
                        tmpSB.Append("[" & tmpMapEntry.Value & "]=@" & tmpMapEntry.Key & ", ")
                    Next
                    ' Drops the ", " left after the last assignment.
                    tmpSB.Remove(tmpSB.Length - 2, 2)
                    _SQLUpdateString = tmpSB.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        ''' <summary>
        ''' The first six characters of each name, so "Bestell" and "Lieferanten" give
        ''' "BestelLiefer". Select aliases and reader lookups both use this value, so they always
        ''' agree.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Lieferanten"
            End Get
        End Property
#End Region

#Region "Events"

#End Region

#Region "Event Handlers"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Clears all three cached statements together, so each is rebuilt with the current filter.
        ''' Without this, cached SQL could name columns that CreateParamsDictFromEntity no longer
        ''' supplies, or the reverse.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(ByVal pDA As DataAccess)
            _DA = pDA
            ' Removing first means the handler is attached exactly once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Me.Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Me.Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared, and it depends only on the shared TableAlias, so it can be handed to DBSelect as
        ''' a delegate. Each property is filled only when its aliased column is in the result.
        ''' Columns left out by PropertiesFilter therefore keep the entity's default values.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As BestellLieferant
            ' The integer array only supplies the indexes 0 to FieldCount - 1; each one is turned
            ' into its column name. IndexOf then needs an exact, case-sensitive match.
            Dim tmpColList As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim ordinal As Integer
            Dim tmpItem As New BestellLieferant
            With tmpItem
                ordinal = tmpColList.IndexOf(TableAlias & "RecordNr")
                If ordinal >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "BestellPosNr")
                If ordinal >= 0 Then .BestellPosNr = DataAccess.CInt(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "PosNr")
                If ordinal >= 0 Then .PosNr = DataAccess.CInt(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "LieferantNr")
                If ordinal >= 0 Then .LieferantNr = DataAccess.CStr(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "LieferNr")
                If ordinal >= 0 Then .LieferNr = DataAccess.CStr(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "PreisProEinheit")
                If ordinal >= 0 Then .PreisProEinheit = DataAccess.CDbl(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "LieferantName")
                If ordinal >= 0 Then .LieferantName = DataAccess.CStr(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "LieferDatum")
                If ordinal >= 0 Then .LieferDatum = DataAccess.CDate(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "Bevorzugt")
                If ordinal >= 0 Then .Bevorzugt = DataAccess.CBool(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "Menge")
                If ordinal >= 0 Then .Menge = DataAccess.CDbl(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "Angefragt")
                If ordinal >= 0 Then .Angefragt = DataAccess.CBool(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "Bestellt")
                If ordinal >= 0 Then .Bestellt = DataAccess.CBool(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "Teilmengen")
                If ordinal >= 0 Then .Teilmengen = DataAccess.CBool(pDataReader(ordinal))
                ordinal = tmpColList.IndexOf(TableAlias & "Preiseinheit")
                If ordinal >= 0 Then .Preiseinheit = DataAccess.CInt(pDataReader(ordinal))
            End With
            Return tmpItem
        End Function

        Private Function CreateParamsDictFromEntity(ByVal pEntity As BestellLieferant) As Dictionary(Of String, Object)
            Dim result As New Dictionary(Of String, Object)
            With result
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BestellPosNr") Then .Add("BestellPosNr", pEntity.BestellPosNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNr") Then .Add("PosNr", pEntity.PosNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNr") Then .Add("LieferantNr", pEntity.LieferantNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferNr") Then .Add("LieferNr", pEntity.LieferNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PreisProEinheit") Then .Add("PreisProEinheit", pEntity.PreisProEinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantName") Then .Add("LieferantName", pEntity.LieferantName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferDatum") Then .Add("LieferDatum", pEntity.LieferDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bevorzugt") Then .Add("Bevorzugt", pEntity.Bevorzugt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Menge") Then .Add("Menge", pEntity.Menge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Angefragt") Then .Add("Angefragt", pEntity.Angefragt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bestellt") Then .Add("Bestellt", pEntity.Bestellt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Teilmengen") Then .Add("Teilmengen", pEntity.Teilmengen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preiseinheit") Then .Add("Preiseinheit", pEntity.Preiseinheit)
            End With
            Return result
        End Function

        ''' <summary>
        ''' Targets the row by RecordNr alone, regardless of PropertiesFilter. On failure the
        ''' exception text is returned in prefstrErrMsg instead of being thrown.
        ''' </summary>
        Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim tmpSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim params As New Dictionary(Of String, Object)
                params.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, tmpSQL, params)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Matches on both BestellPosNr and LieferantNr and returns the first row found. It returns
        ''' Nothing when nothing matches or on error. An error inside GetList is already reported
        ''' through prefstrErrMsg, so the result can be Nothing with a message set.
        ''' </summary>
        Public Function GetByBestellPosNr(ByVal pintBestellPositionRecordNr As Integer, ByVal pstrLieferantNr As String, ByRef prefstrErrMsg As String) As BestellLieferant
            Dim result As BestellLieferant = Nothing
            prefstrErrMsg = ""
            Try
                ' The alias prefix is needed because the select names the table by TableAlias.
                Dim tmpSQL = "where " & TableAlias & ".[BestellPosNr] = @BestellPosNr"
                tmpSQL += " and " & TableAlias & ".[LieferantNr] = @LieferantNr"
                Dim params As New Dictionary(Of String, Object)
                params.Add("BestellPosNr", pintBestellPositionRecordNr)
                params.Add("LieferantNr", pstrLieferantNr)
                Dim tmpResult As List(Of BestellLieferant) = GetList(tmpSQL, params, prefstrErrMsg)
                If tmpResult.Count > 0 Then
                    result = tmpResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns Nothing when no row has this RecordNr, and the first row if several match.
        ''' </summary>
        Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As BestellLieferant
            Dim result As BestellLieferant = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim params As New Dictionary(Of String, Object)
                params.Add("RecordNr", pintRecordNr)
                Dim tmpResult As List(Of BestellLieferant) = GetList(tmpSQL, params, prefstrErrMsg)
                If tmpResult.Count > 0 Then
                    result = tmpResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' pstrAddSQL follows the cached select after a space; an empty string reads every row. On
        ''' error the list is empty rather than Nothing, so callers may check Count directly.
        ''' </summary>
        Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of BestellLieferant)
            Dim result As New List(Of BestellLieferant)
            prefstrErrMsg = ""
            Try
                Dim tmpSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only BestellLieferant items from whatever DBSelect returns.
                result = DA.DBSelect(DBName, tmpSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of BestellLieferant)().ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return result
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BestellLieferant)
            ' Passes no where clause and no parameters, which reads the whole table.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Sub Insert(ByVal pEntity As BestellLieferant, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim tmpSQL As String = SQLInsertString
                ' Built with the same filter as SQLInsertString, so each @placeholder has a
                ' matching entry once RecordNr is removed.
                Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                params.Remove("RecordNr") ' RecordNr is Identity -> it MUST not be inserted
                DA.DBNonQuery(DBName, tmpSQL, params)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Updates the row identified by pEntity.RecordNr. Only the filtered columns are written,
        ''' so other columns keep their stored values.
        ''' </summary>
        Public Sub Update(ByVal pEntity As BestellLieferant, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim tmpSQL As String = SQLUpdateString
                tmpSQL += " where [RecordNr] = @RecordNr"
                Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                params.Remove("RecordNr") ' RecordNr is Identity -> it MUST not be updated
                ' RecordNr is removed and then added once more, so the where clause always has
                ' @RecordNr. This holds whether or not the filter lists RecordNr, and it avoids a
                ' duplicate-key error from Add when the filter does list it.
                Dim paramsWithRecordNr As New Dictionary(Of String, Object)
                params.ToList().ForEach(Sub(kvp) paramsWithRecordNr.Add(kvp.Key, kvp.Value))
                paramsWithRecordNr.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, tmpSQL, paramsWithRecordNr)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

#End Region

#Region "Helper Methods"

#End Region

#Region "Nested Types"

#End Region

    End Class
End Namespace
