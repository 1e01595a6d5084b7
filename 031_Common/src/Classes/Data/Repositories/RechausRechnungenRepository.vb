' Builds and runs parameterized SQL insert, select, update and delete commands for the Rechnungen
' table of the Rechaus database, and turns result rows into RechausRechnungen entities. A shared
' mapping from entity property names to column names drives all generated SQL. Each instance's
' PropertiesFilter narrows that mapping to chosen properties. The three command strings are built
' lazily and cached until the filter changes. Reads go through the private GetList, which appends
' a clause to the cached select and lets DataAccess call CreateEntityFromDataReader for each row;
' public methods catch exceptions and report them through a ByRef error message instead of
' throwing.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports System.Threading
Imports Common.VB.Classes
Imports Classes.Data.Entities

Namespace Classes.Data.Repositories

Public Class RechausRechnungenRepository

#Region "Fields"

   ''' <summary>
   ''' Set once in the constructor and used by every method for table names and execution; if it is
   ''' Nothing, each public method fails inside its Try and returns the failure as an error message.
   ''' </summary>
   Private _DA As DataAccess
   ''' <summary>
   ''' Empty means every mapped property takes part; otherwise only listed keys do, and entries that
   ''' are not mapping keys are ignored. Any change clears the cached SQL strings through the
   ''' CollectionChanged handler.
   ''' </summary>
   Private _PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)

   ' SQL commands for basic CRUD operations
   Private _SQLInsertString As String = ""
   ''' <summary>
   ''' An empty cached string means the matching property getter rebuilds it on next access.
   ''' </summary>
   Private _SQLSelectString As String = ""
   Private _SQLUpdateString As String = ""

   ' Mapping table between database and class columns. Synonyms are column aliases within the select statement.
   Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region 'Fields

#Region "Properties"

   ' Data access object
   Private ReadOnly Property DA As DataAccess
      Get
         Return _DA
      End Get
   End Property

   ' Mapping table between database and class columns. Synonyms are column aliases within the select statement.
   Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
      Get
         ' Created on first access and shared by all instances. Keys are entity property names,
         ' used as parameter names and alias suffixes; values are database column names. Every
         ' pair here is identical, but the generators always use the value for columns and the key
         ' for parameters and aliases.
         If IsNothing(_DBColumnMapping)
            _DBColumnMapping = New Dictionary(Of String, String)
            With _DBColumnMapping
               .Add("RecordNr", "RecordNr")
               .Add("Datum", "Datum")
               .Add("Kundennr", "Kundennr")
               .Add("KundenName", "KundenName")
               .Add("KundenOrt", "KundenOrt")
               .Add("RechAdr", "RechAdr")
               .Add("RepPrj", "RepPrj")
               .Add("RepPrjNr", "RepPrjNr")
               .Add("RechnungsNr", "RechnungsNr")
               .Add("Rechnungsart", "Rechnungsart")
               .Add("Nettobetrag", "Nettobetrag")
               .Add("MWSt", "MWSt")
               .Add("LoeschMarker", "LoeschMarker")
               .Add("Bemerkung", "Bemerkung")
               .Add("ArchivDMSGUID", "ArchivDMSGUID")
            End With
         End If
         Return _DBColumnMapping
      End Get
   End Property

   ' Database name
   Public Shared ReadOnly Property DBName As String
      Get
         Return "Rechaus"
      End Get
   End Property

   ' Properties filter
   Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
      Get
         Return _PropertiesFilter
      End Get
   End Property

   ' SQL string for insert command
   Private ReadOnly Property SQLInsertString As String
      Get
         ' Built once per filter state. Example: with filter {"RecordNr", "Datum"}, RecordNr is
         ' dropped and the result is "insert into <table> ([Datum]) values (@Datum)".
         If String.IsNullOrEmpty(_SQLInsertString) Then
            Dim sb As New StringBuilder
            Dim dicMapping As New Dictionary(Of String, String)

            For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
               If PropertiesFilter.Count = 0 OrElse
                  PropertiesFilter.Contains(kvp.Key) Then
                  ' Field must be included.
                  dicMapping.Add(kvp.Key, kvp.Value)
               End If
            Next

            ' Auto-assigned primary key is not part of insert command.
            dicMapping.Remove("RecordNr")

            ' Values and Keys of the same dictionary enumerate in matching order, so column i
            ' always pairs with parameter i.
            Dim colNames As List(Of String) = dicMapping.Values.ToList
            Dim paramNames As List(Of String) = dicMapping.Keys.ToList

            ' The physical table name comes from DataAccess for this database and table, so the
            ' generated SQL follows whatever naming it applies.
            sb.Append("insert into " & DA.GetTableName(DBName, TableName))
            sb.Append(" ([" & String.Join("], [", colNames) & "])")
            sb.Append(" values (@" & String.Join(", @", paramNames) & ")")

            _SQLInsertString = sb.ToString
         End If
         Return _SQLInsertString
      End Get
   End Property

   ' SQL string for select command
   Private ReadOnly Property SQLSelectString As String
      Get
         ' Each selected column is aliased as TableAlias plus the property name, for example
         ' RechauRechnu.[Datum] as [RechauRechnuDatum]. CreateEntityFromDataReader finds columns
         ' by exactly these alias names.
         If String.IsNullOrEmpty(_SQLSelectString) Then
            Dim sb As New StringBuilder
            Dim dicMapping As New Dictionary(Of String, String)

            For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
               If PropertiesFilter.Count = 0 OrElse
                  PropertiesFilter.Contains(kvp.Key) Then
                  ' Field must be included.
                  dicMapping.Add(kvp.Key, kvp.Value)
               End If
            Next

            sb.Append("select ")
            For Each kvp As KeyValuePair(Of String, String) In dicMapping
               sb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
            Next
            ' Strips the trailing ", " left after the last column.
            sb.Remove(sb.Length - 2, 2)
            ' The table gets the same alias as the column prefixes, so clauses appended by GetList
            ' must reference columns through TableAlias.
            sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

            _SQLSelectString = sb.ToString
         End If
         Return _SQLSelectString
      End Get
   End Property

   ' SQL string for update command
   Private ReadOnly Property SQLUpdateString As String
      Get
         ' Produces only the set part, e.g. "update <table> set [Datum]=@Datum, [MWSt]=@MWSt".
         ' Update appends the where clause on RecordNr.
         If String.IsNullOrEmpty(_SQLUpdateString) Then
            Dim sb As New StringBuilder
            Dim dicMapping As New Dictionary(Of String, String)

            For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
               If PropertiesFilter.Count = 0 OrElse
                  PropertiesFilter.Contains(kvp.Key) Then
                  ' Field must be included.
                  dicMapping.Add(kvp.Key, kvp.Value)
               End If
            Next

            ' Primary key is not part of set command.
            dicMapping.Remove("RecordNr")

            ' Columns here carry no table alias, unlike in the select string.
            sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
            For Each kvp As KeyValuePair(Of String, String) In dicMapping
               sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
            Next
            ' Strips the trailing ", " after the last assignment.
            sb.Remove(sb.Length - 2, 2)

            _SQLUpdateString = sb.ToString
         End If
         Return _SQLUpdateString
      End Get
   End Property

   ' Table alias
   Friend Shared ReadOnly Property TableAlias As String
      Get
         ' Left takes up to six characters of each name: "Rechau" & "Rechnu" gives "RechauRechnu".
         ' Select aliases, reader lookups and where clauses all depend on this value staying the
         ' same.
         Return Left(DBName, 6) & Left(TableName, 6)
      End Get
   End Property

   ' Table name
   Public Shared ReadOnly Property TableName As String
      Get
         Return "Rechnungen"
      End Get
   End Property

#End Region 'Properties

#Region "Methods"

   ' Event handler for PropertiesFilter.CollectionChanged
   Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
      ' Reset SQL command strings.
      _SQLInsertString = String.Empty
      ' Any change to the filter (add, remove, replace, clear) empties all three strings, so each
      ' getter rebuilds against the new filter on next use.
      _SQLSelectString = String.Empty
      _SQLUpdateString = String.Empty
   End Sub

   ''' <summary>
   ''' RemoveHandler finds nothing to detach on the freshly created collection. AddHandler then ties
   ''' cache invalidation to this instance's filter.
   ''' </summary>
   Public Sub New(pDA As DataAccess)
      ' Set required field values.
      _DA = pDA
      ' Add event handlers.
      RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
      AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
   End Sub

   ' Create entity from data reader
   Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As RechausRechnungen
      Dim intOrdinal As Integer
      ' Collects the reader's column names in ordinal order, so a later IndexOf yields the
      ' ordinal. The lambda ignores the element value and uses only its index.
      Dim lstColumns As List(Of String) = (Enumerable.Range(0, pDataReader.FieldCount)).Select(Function(zero, index) pDataReader.GetName(index)).ToList
      Dim entity As New RechausRechnungen

      ' Each property is assigned only if its aliased column is present in the result. Properties
      ' excluded by the filter therefore keep the defaults of a new RechausRechnungen.
      With entity
         ' List.IndexOf compares case-sensitively, so the alias prefix and property name must
         ' match the select string's aliases exactly.
         intOrdinal = lstColumns.IndexOf(TableAlias & "RecordNr")
         If intOrdinal >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "Datum")
         If intOrdinal >= 0 Then .Datum = DataAccess.CDate(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "Kundennr")
         If intOrdinal >= 0 Then .Kundennr = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "KundenName")
         If intOrdinal >= 0 Then .KundenName = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "KundenOrt")
         If intOrdinal >= 0 Then .KundenOrt = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "RechAdr")
         If intOrdinal >= 0 Then .RechAdr = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "RepPrj")
         If intOrdinal >= 0 Then .RepPrj = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "RepPrjNr")
         If intOrdinal >= 0 Then .RepPrjNr = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "RechnungsNr")
         If intOrdinal >= 0 Then .RechnungsNr = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "Rechnungsart")
         If intOrdinal >= 0 Then .Rechnungsart = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "Nettobetrag")
         If intOrdinal >= 0 Then .Nettobetrag = DataAccess.CDbl(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "MWSt")
         If intOrdinal >= 0 Then .MWSt = DataAccess.CDbl(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "LoeschMarker")
         If intOrdinal >= 0 Then .LoeschMarker = DataAccess.CInt(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "Bemerkung")
         If intOrdinal >= 0 Then .Bemerkung = DataAccess.CStr(pDataReader(intOrdinal))

         intOrdinal = lstColumns.IndexOf(TableAlias & "ArchivDMSGUID")
         If intOrdinal >= 0 Then .ArchivDMSGUID = DataAccess.CStr(pDataReader(intOrdinal))

      End With

      Return entity
   End Function

   ' Create params dictionary from entity
   Private Function CreateParamsDictFromEntity(pEntity As RechausRechnungen) As Dictionary(Of String, Object)
      ' One entry per included property, keyed by the mapping key so it matches the @ parameter
      ' names in the insert and update strings. This block must stay in step with DBColumnMapping
      ' when columns are added.
      Dim dicParams As New Dictionary(Of String, Object)

      With dicParams
         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("RecordNr") Then
            .Add("RecordNr", pEntity.RecordNr)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("Datum") Then
            .Add("Datum", pEntity.Datum)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("Kundennr") Then
            .Add("Kundennr", pEntity.Kundennr)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("KundenName") Then
            .Add("KundenName", pEntity.KundenName)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("KundenOrt") Then
            .Add("KundenOrt", pEntity.KundenOrt)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("RechAdr") Then
            .Add("RechAdr", pEntity.RechAdr)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("RepPrj") Then
            .Add("RepPrj", pEntity.RepPrj)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("RepPrjNr") Then
            .Add("RepPrjNr", pEntity.RepPrjNr)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("RechnungsNr") Then
            .Add("RechnungsNr", pEntity.RechnungsNr)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("Rechnungsart") Then
            .Add("Rechnungsart", pEntity.Rechnungsart)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("Nettobetrag") Then
            .Add("Nettobetrag", pEntity.Nettobetrag)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("MWSt") Then
            .Add("MWSt", pEntity.MWSt)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("LoeschMarker") Then
            .Add("LoeschMarker", pEntity.LoeschMarker)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("Bemerkung") Then
            .Add("Bemerkung", pEntity.Bemerkung)
         End If

         If PropertiesFilter.Count = 0 OrElse
            PropertiesFilter.Contains("ArchivDMSGUID") Then
            .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
         End If


      End With

      Return dicParams
   End Function

   ' Delete entity by record number
   Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
      Dim strSQL As String
      Dim params As Dictionary(Of String, Object)

      ' Cleared first so an empty message after the call means success.
      prefstrErrMsg = ""

      Try
         ' Uses the unaliased table name. A record number that matches no row deletes nothing and
         ' produces no error.
         strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
         params = New Dictionary(Of String, Object)
         params.Add("RecordNr", pintRecordNr)
         DA.DBNonQuery(DBName, strSQL, params)
      Catch ex As Exception
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
   End Sub

   ' Get entity by record number
   Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As RechausRechnungen
      Dim entity As RechausRechnungen = Nothing
      Dim strAddSQL As String
      Dim params As Dictionary(Of String, Object)
      Dim lst As List(Of RechausRechnungen)

      prefstrErrMsg = ""

      Try
         ' Uses the alias because this clause is appended to the aliased select string.
         strAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
         params = New Dictionary(Of String, Object)
         params.Add("RecordNr", pintRecordNr)
         ' GetList catches its own errors, sets the message and returns an empty list. In that
         ' case, and when no row matches, entity stays Nothing.
         lst = GetList(strAddSQL, params, prefstrErrMsg)
         If lst.Count > 0 Then
            entity = lst(0)
         End If
      Catch ex As Exception
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return entity
   End Function

   ' Get list
   Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of RechausRechnungen)
      Dim lst As List(Of RechausRechnungen) = New List(Of RechausRechnungen)
      Dim strSQL As String

      prefstrErrMsg = ""

      Try
         ' pstrAddSQL must be valid SQL after the from clause; an empty string yields the plain
         ' select of all rows.
         strSQL = SQLSelectString & " " & pstrAddSQL
         ' DBSelect calls CreateEntityFromDataReader for each row. OfType keeps only
         ' RechausRechnungen items and casts them. On an exception, lst remains the empty list
         ' created above.
         lst = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, CancellationToken.None).OfType(Of RechausRechnungen)().ToList
      Catch ex As Exception
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return lst
   End Function

   ' Get complete unfiltered list
   Public Function GetList(ByRef prefstrErrMsg As String) As List(Of RechausRechnungen)
      Dim lst As List(Of RechausRechnungen)
      ' No clause and no parameters, so every row is returned with the currently filtered columns.
      lst = GetList("", Nothing, prefstrErrMsg)
      Return lst
   End Function

   ' Get list by range values
   Public Function GetListByRange(pstrKundenArtNr As String, pstrRepPrjNr As String, pbolRepPrj As Boolean,
                                  pstrRechNr As String, pstrRechnungsart As String, ByRef prefstrErrMsg As String) As List(Of RechausRechnungen)
      Dim lst As List(Of RechausRechnungen) = Nothing
      Dim strAddSQL As String
      Dim params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
         ' True selects rows with RepPrj 'R', False selects rows with 'P'; the value is embedded
         ' as a literal, not a parameter.
         strAddSQL = "where (" & TableAlias & ".[RepPrj] = " & If(pbolRepPrj, "'R')", "'P')")
         ' An empty customer number also matches null columns. Example: "" gives "KundenNr =
         ' @KundenNr or KundenNr is null", while "123" gives only "KundenNr = @KundenNr". The next
         ' two lines follow the same pattern for RepPrjNr and RechnungsNr.
         strAddSQL &= " and (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenArtNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
         strAddSQL &= " and (" & TableAlias & ".[RepPrjNr] = @RepPrjNr" & If(String.IsNullOrEmpty(pstrRepPrjNr), " or " & TableAlias & ".[RepPrjNr] is null)", ")")
         strAddSQL &= " and (" & TableAlias & ".[RechnungsNr] = @RechnungsNr" & If(String.IsNullOrEmpty(pstrRechNr), " or " & TableAlias & ".[RechnungsNr] is null)", ")")
         ' Only the exact string "Gutschrift" selects credit notes; any other value, including
         ' Nothing, selects the rest. Under SQL null semantics, rows whose RechnungsArt is null
         ' fail the <> test and are excluded.
         If pstrRechnungsart = "Gutschrift" Then
            strAddSQL &= " and (" & TableAlias & ".[RechnungsArt] = 'Gutschrift')"
         Else
            strAddSQL &= " and (" & TableAlias & ".[RechnungsArt] <> 'Gutschrift')"
         End If

         params = New Dictionary(Of String, Object)
         params.Add("KundenNr", pstrKundenArtNr)
         params.Add("RepPrjNr", pstrRepPrjNr)
         params.Add("RechnungsNr", pstrRechNr)
         ' If building the clause throws, lst stays Nothing. If the query fails, GetList returns
         ' an empty list with the message set.
         lst = GetList(strAddSQL, params, prefstrErrMsg)

      Catch ex As Exception
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return lst
   End Function

   ' Insert new entity
   Public Sub Insert(pEntity As RechausRechnungen, ByRef prefstrErrMsg As String)
      Dim strSQL As String
      Dim params As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
         ' Comes from the cache, so it reflects the filter in effect at this moment.
         strSQL = SQLInsertString
         params = CreateParamsDictFromEntity(pEntity)
         ' The auto-assigned primary key record number must not be included in insert statement.
         params.Remove("RecordNr")
         DA.DBNonQuery(DBName, strSQL, params)
      Catch ex As Exception
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
   End Sub

   ' Update existent entity
   Public Sub Update(pEntity As RechausRechnungen, ByRef prefstrErrMsg As String)
      Dim strSQL As String
      Dim paramsUpdate As Dictionary(Of String, Object)
      Dim paramsWhere As Dictionary(Of String, Object)

      prefstrErrMsg = ""

      Try
         strSQL = SQLUpdateString
         strSQL &= " where [RecordNr] = @RecordNr"
         ' Holds only filter-included properties, matching the set columns of SQLUpdateString.
         paramsUpdate = CreateParamsDictFromEntity(pEntity)
         ' Primary Key is not part of set-command.
         paramsUpdate.Remove("RecordNr")
         paramsWhere = New Dictionary(Of String, Object)
         ' The final dictionary holds the set parameters followed by RecordNr. RecordNr is always
         ' added for the where clause, even when the filter excludes it.
         paramsUpdate.ToList.ForEach(Sub(kvp) paramsWhere.Add(kvp.Key, kvp.Value))
         paramsWhere.Add("RecordNr", pEntity.RecordNr)
         DA.DBNonQuery(DBName, strSQL, paramsWhere)
      Catch ex As Exception
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
   End Sub

#End Region 'Methods

End Class

End Namespace
