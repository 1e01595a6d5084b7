' Maps the Fremdleistung entity to a database table by building SQL from a shared
' property-to-column mapping and running it through DataAccess. The select, insert and update
' statements are each built once from DBColumnMapping, narrowed by PropertiesFilter, and cached
' until the filter changes. The constructor wires up that change event. Reads go through GetList,
' which appends caller SQL to the cached select and turns each row into an entity with
' CreateEntityFromDataReader, matching columns by their TableAlias prefix. Writes take named
' parameters from CreateParamsDictFromEntity, whose keys pass the same filter test as the cached
' SQL. Every public method first clears the error text, then reports failures through it instead
' of throwing.
Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Transactions
Imports Common.VB.Classes
Imports Entities
Imports Interfaces

Namespace Repositories
  Public Class FremdleistungRepository
    Implements IFremdleistungRepository

    Private ReadOnly _DA As DataAccess
    Private ReadOnly Property DA() As DataAccess
      Get
        Return _DA
      End Get
    End Property

    ''' <summary>
    ''' Keys are entity property names, which also serve as SQL parameter names and column alias
    ''' suffixes; values are the table's column names. The dictionary is built lazily on first
    ''' access and shared by all instances. A new entry also needs matching lines in
    ''' CreateEntityFromDataReader and CreateParamsDictFromEntity, because those two list the
    ''' properties by hand.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
      Get
        If IsNothing(_DBColumnMapping) Then
          _DBColumnMapping = New Dictionary(Of String, String)
          With _DBColumnMapping
            .Add("RecordNr", "RecordNr")
            .Add("Datum", "Datum")
            .Add("PrjNr", "PrjNr")
            .Add("Subunternehmer", "Subunternehmer")
            .Add("RechnungNr", "RechnungNr")
            .Add("RechnungBetrag", "RechnungBetrag")
            .Add("Notizen", "Notizen")
            .Add("Titel", "Titel")
            .Add("PosNr", "PosNr")
            .Add("PrjRecNr", "PrjRecNr")
            .Add("Reparatur", "Reparatur")
            .Add("ImpoFIBU", "ImpoFIBU")
            .Add("ArchivDMSGUID", "ArchivDMSGUID")
            .Add("PosNrNeu", "PosNrNeu")
            .Add("OPLieferantenBuchungsNr", "OPLieferantenBuchungsNr")
          End With
        End If
        Return _DBColumnMapping
      End Get
    End Property

    Public Shared ReadOnly Property DBName As String = "Nachka"

    ''' <summary>
    ''' Property names that restrict which columns the SQL statements and parameter dictionaries
    ''' include; an empty collection means all mapped columns. Any change clears the cached SQL
    ''' strings, so the next access rebuilds them.
    ''' </summary>
    Private ReadOnly _PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)
    Public ReadOnly Property PropertiesFilter() As ObservableCollection(Of String)
      Get
        Return _PropertiesFilter
      End Get
    End Property
    Private _SQLInsertString As String = ""
    Private ReadOnly Property SQLInsertString() As String
      Get
        ' An empty string marks the cache as needing a rebuild. Example: with the filter set to
        ' Datum and PrjNr, this yields "insert into <table> ([Datum], [PrjNr]) values (@Datum,
        ' @PrjNr)".
        If String.IsNullOrEmpty(_SQLInsertString) Then
          Dim strSQL As New StringBuilder
          Dim dicColumns As New Dictionary(Of String, String)    'alias-Name, Column-Name
          For Each kvpMap In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpMap.Key) Then
              dicColumns.Add(kvpMap.Key, kvpMap.Value)
            End If
          Next
          ' RecordNr never appears among the inserted columns, and Insert drops it from the
          ' parameters to match. Remove does nothing if the filter already left it out.
          dicColumns.Remove("RecordNr")
          Dim lstColNames As List(Of String) = dicColumns.Values.ToList
          Dim lstColNames2 As List(Of String) = dicColumns.Keys.ToList

          strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
          ' Column names come from Values and parameter names from Keys of the same dictionary, so
          ' the two lists stay in the same order.
          strSQL.Append(" ([" & String.Join("], [", lstColNames) & "])")
          strSQL.Append(" values (@" & String.Join(", @", lstColNames2) & ")")

          _SQLInsertString = strSQL.ToString
        End If
        Return _SQLInsertString
      End Get
    End Property
    Private _SQLSelectString As String = ""
    Private ReadOnly Property SQLSelectString() As String
      Get
        If String.IsNullOrEmpty(_SQLSelectString) Then
          Dim strSQL As New StringBuilder
          Dim dicColumns As New Dictionary(Of String, String)    'alias-Name, Column-Name
          For Each kvpMap In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpMap.Key) Then
              dicColumns.Add(kvpMap.Key, kvpMap.Value)
            End If
          Next

          strSQL.Append("select ")
          For Each kvpCol In dicColumns
            ' Each column is aliased as TableAlias plus its key, e.g. NachkaFremdl.[Datum] as
            ' [NachkaFremdlDatum]. CreateEntityFromDataReader looks columns up by exactly these
            ' alias names. RecordNr is kept here unless the filter excludes it.
            strSQL.Append(TableAlias & ".[" & kvpCol.Value & "] as [" & TableAlias & kvpCol.Key & "], ")
          Next
          strSQL.Remove(strSQL.Length - 2, 2)    'Letztes Komma entfernen
          ' The table gets the same alias, so the clause a caller passes to GetList can refer to
          ' TableAlias.[Column], as GetByRecordNr does.
          strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

          _SQLSelectString = strSQL.ToString
        End If
        Return _SQLSelectString
      End Get
    End Property
    Private _SQLUpdateString As String = ""
    Private ReadOnly Property SQLUpdateString() As String
      Get
        ' The cached text holds only the set list, without a where clause; Update appends the
        ' where clause on each call.
        If String.IsNullOrEmpty(_SQLUpdateString) Then
          Dim strSQL As New StringBuilder
          Dim dicColumns As New Dictionary(Of String, String)    'alias-Name, Column-Name
          For Each kvpMap In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpMap.Key) Then
              dicColumns.Add(kvpMap.Key, kvpMap.Value)
            End If
          Next
          dicColumns.Remove("RecordNr")

          strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
          For Each kvpColumn In dicColumns
            strSQL.Append("[" & kvpColumn.Value & "]=@" & kvpColumn.Key & ", ")
          Next
          strSQL.Remove(strSQL.Length - 2, 2)    'Letztes Komma entfernen

          _SQLUpdateString = strSQL.ToString
        End If
        Return _SQLUpdateString
      End Get
    End Property

    REM // Konstanten
    Friend Shared ReadOnly Property TableAlias() As String
      Get
        ' Left returns the whole string when it is shorter than 6 characters. With the values
        ' shown, "Nachka" and "Fremdl" give "NachkaFremdl".
        Return Left(DBName, 6) & Left(TableName, 6)
      End Get
    End Property
    Public Shared ReadOnly Property TableName() As String = "Fremdleistung"


    REM // Methoden
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
      ' Clearing all three makes each lazy getter rebuild its statement with the new filter on
      ' next access.
      _SQLInsertString = String.Empty
      _SQLSelectString = String.Empty
      _SQLUpdateString = String.Empty
    End Sub
    Public Sub New(pDA As DataAccess)
      _DA = pDA
      ' Removing the handler before adding it keeps it attached only once.
      RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
      AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub
    ''' <summary>
    ''' Shared, so it can be handed to DBSelect as a delegate. The reader's column names are read
    ''' once. Each property is set only when its aliased column is in the result; otherwise it keeps
    ''' the value given by New Fremdleistung. As a result, a filtered select fills only the filtered
    ''' properties.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Fremdleistung
      Dim lstColumns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
      Dim intIDX As Integer
      Dim objResult As New Fremdleistung
      With objResult
        intIDX = lstColumns.IndexOf(TableAlias & "RecordNr")
        If intIDX >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "Datum")
        If intIDX >= 0 Then .Datum = DataAccess.CDate(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "PrjNr")
        If intIDX >= 0 Then .PrjNr = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "Subunternehmer")
        If intIDX >= 0 Then .Subunternehmer = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "RechnungNr")
        If intIDX >= 0 Then .RechnungNr = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "RechnungBetrag")
        If intIDX >= 0 Then .RechnungBetrag = DataAccess.CDbl(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "Notizen")
        If intIDX >= 0 Then .Notizen = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "Titel")
        If intIDX >= 0 Then .Titel = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "PosNr")
        If intIDX >= 0 Then .PosNr = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "PrjRecNr")
        If intIDX >= 0 Then .PrjRecNr = DataAccess.CInt(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "Reparatur")
        If intIDX >= 0 Then .Reparatur = DataAccess.CBool(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "ImpoFIBU")
        If intIDX >= 0 Then .ImpoFIBU = DataAccess.CBool(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "ArchivDMSGUID")
        If intIDX >= 0 Then .ArchivDMSGUID = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "PosNrNeu")
        If intIDX >= 0 Then .PosNrNeu = DataAccess.CStr(pDataReader(intIDX))
        intIDX = lstColumns.IndexOf(TableAlias & "OPLieferantenBuchungsNr")
        If intIDX >= 0 Then .OPLieferantenBuchungsNr = DataAccess.CInt(pDataReader(intIDX))
      End With
      Return objResult
    End Function
    Private Function CreateParamsDictFromEntity(pEntity As Fremdleistung) As Dictionary(Of String, Object)
      Dim objResult = New Dictionary(Of String, Object)
      With objResult
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Subunternehmer") Then .Add("Subunternehmer", pEntity.Subunternehmer)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungNr") Then .Add("RechnungNr", pEntity.RechnungNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungBetrag") Then .Add("RechnungBetrag", pEntity.RechnungBetrag)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then .Add("Notizen", pEntity.Notizen)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Titel") Then .Add("Titel", pEntity.Titel)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNr") Then .Add("PosNr", pEntity.PosNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjRecNr") Then .Add("PrjRecNr", pEntity.PrjRecNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImpoFIBU") Then .Add("ImpoFIBU", pEntity.ImpoFIBU)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchivDMSGUID") Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNrNeu") Then .Add("PosNrNeu", pEntity.PosNrNeu)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OPLieferantenBuchungsNr") Then .Add("OPLieferantenBuchungsNr", pEntity.OPLieferantenBuchungsNr)
      End With
      Return objResult
    End Function
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IFremdleistungRepository.Delete
      prefstrErrMsg = ""
      Try
        ' The filter and table alias play no part here; the row is matched directly on the
        ' RecordNr column.
        Dim strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", pintRecordNr)
        DA.DBNonQuery(DBName, strSQL, dicParams)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Fremdleistung Implements IFremdleistungRepository.GetByRecordNr
      Dim objResult As Fremdleistung = Nothing
      prefstrErrMsg = ""
      Try
        ' For 5 this gives "where (NachkaFremdl.[RecordNr] = @RecordNr)". For 0 it gives "where
        ' (NachkaFremdl.[RecordNr] = @RecordNr or NachkaFremdl.[RecordNr] is null)", so 0 also
        ' matches rows with no number.
        Dim strReqSQL = "where (" & TableAlias & ".[RecordNr] = @RecordNr" & If(pintRecordNr = 0, " or " & TableAlias & ".[RecordNr] is null)", ")")
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", pintRecordNr)
        ' GetList sets prefstrErrMsg itself and returns an empty list on failure, so objResult
        ' stays Nothing. The same happens when no row matches.
        Dim lstObjects = GetList(strReqSQL, dicParams, prefstrErrMsg)
        ' When several rows match, only the first one returned is used.
        If lstObjects.Count > 0 Then _
            objResult = lstObjects(0)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return objResult
    End Function
    Public Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Fremdleistung) Implements IFremdleistungRepository.GetList
      Dim objResult As New List(Of Fremdleistung)
      prefstrErrMsg = ""
      Try
        ' pstrAddSQL is appended verbatim after the from clause, so it uses TableAlias column
        ' names, and its @names need entries in pdicParams.
        Dim strSQL = SQLSelectString & " " & pstrAddSQL
        ' OfType casts DBSelect's results to Fremdleistung. If an exception occurs, objResult
        ' remains the empty list created above.
        objResult = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Fremdleistung).ToList
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return objResult
    End Function
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Fremdleistung) Implements IFremdleistungRepository.GetList
      ' An empty clause with no parameters selects every row, limited to the filtered columns.
      Return GetList("", Nothing, prefstrErrMsg)
    End Function
    Public Sub Insert(pEntity As Fremdleistung, ByRef prefstrErrMsg As String) Implements IFremdleistungRepository.Insert
      prefstrErrMsg = ""
      Try
        Dim strSQL = SQLInsertString
        Dim dicParams = CreateParamsDictFromEntity(pEntity)
        ' The insert text has no RecordNr column, so its parameter is dropped to match.
        dicParams.Remove("RecordNr")
        DA.DBNonQuery(DBName, strSQL, dicParams)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub
    Public Sub Update(pEntity As Fremdleistung, ByRef prefstrErrMsg As String) Implements IFremdleistungRepository.Update
      prefstrErrMsg = ""
      Try
        Dim strSQL = SQLUpdateString
        ' The where clause is appended to a local copy, which leaves the cached set list reusable.
        strSQL &= " where [RecordNr] = @RecordNr"
        Dim dicParams = CreateParamsDictFromEntity(pEntity)
        ' RecordNr is removed and then added last so the where parameter is always present, even
        ' when PropertiesFilter leaves it out. Adding it back afterwards also avoids a duplicate
        ' key when the filter does include it.
        dicParams.Remove("RecordNr")

        Dim dicFinalParams As New Dictionary(Of String, Object)
        dicParams.ToList.ForEach(Sub(kvp) dicFinalParams.Add(kvp.Key, kvp.Value))
        dicFinalParams.Add("RecordNr", pEntity.RecordNr)
        DA.DBNonQuery(DBName, strSQL, dicFinalParams)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub

  End Class
End Namespace
