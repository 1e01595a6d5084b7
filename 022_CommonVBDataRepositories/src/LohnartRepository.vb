' Reads, inserts, updates and deletes Lohnart records in one table through a DataAccess instance.
' A shared map from entity property names to column names drives three SQL strings, each built on
' first use and cached. PropertiesFilter narrows which properties take part, and any change to it
' clears the cached strings so they are rebuilt on next use. Reads go through the private GetList,
' which appends a where clause to the cached select and lets CreateEntityFromDataReader turn each
' row into an entity by matching alias-prefixed column names. The public read and write methods
' report exceptions through a ByRef error message, which is reset to empty first.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Text
Imports System.Threading
Imports Codex.ErrorHandling
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Public Class LohnartRepository

#Region "Felder"

  ''' <summary>
  ''' Supplied by the constructor; resolves the table name and runs every statement against DBName.
  ''' </summary>
  Private _DA As DataAccess
  ''' <summary>
  ''' Empty means every mapped property is used. Otherwise only the listed property names (keys of
  ''' DBColumnMapping, not column names) go into the SQL strings and the parameter dictionary. Each
  ''' instance has its own filter.
  ''' </summary>
  Private _PropertiesFilter As New ObservableCollection(Of String)

  ''' <summary>
  ''' Shared by all instances and built once on first access. Keys are property names, which are
  ''' also used as SQL parameter names and alias suffixes. Values are column names, identical to the
  ''' keys here.
  ''' </summary>
  Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

  ''' <summary>
  ''' An empty string means "not built yet"; the getters below rebuild whenever the field is empty.
  ''' </summary>
  Private _SQLInsertString As String = ""
  Private _SQLSelectString As String = ""
  Private _SQLUpdateString As String = ""

#End Region 'Felder

#Region "Properties"

  Private ReadOnly Property DA As DataAccess
    Get
      Return _DA
    End Get
  End Property

  Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
    Get
      If IsNothing(_DBColumnMapping) Then
        ' Mapping Datenbank-Spaltennamen auf Entity-Eigenschaften
        _DBColumnMapping = New Dictionary(Of String, String)()
        With _DBColumnMapping
          .Add(NameOf(Lohnart.RecordNr), "RecordNr")
          .Add(NameOf(Lohnart.Nummer), "Nummer")
          .Add(NameOf(Lohnart.Bezeichnung), "Bezeichnung")
          .Add(NameOf(Lohnart.Faktor), "Faktor")
          .Add(NameOf(Lohnart.Festbetrag), "Festbetrag")
          .Add(NameOf(Lohnart.ExportLohn), "ExportLohn")
          .Add(NameOf(Lohnart.StundenNichtRechnen), "StundenNichtRechnen")
          .Add(NameOf(Lohnart.LohnartTyp), "LohnartTyp")
          .Add(NameOf(Lohnart.Reihenfolge), "Reihenfolge")
          .Add(NameOf(Lohnart.IsDefault), "IsDefault")
          .Add(NameOf(Lohnart.BRZSymbol), "BRZSymbol")
          .Add(NameOf(Lohnart.BRZLohnart), "BRZLohnart")
          .Add(NameOf(Lohnart.BRZSymbolBezahlt), "BRZSymbolBezahlt")
          .Add(NameOf(Lohnart.BRZSymbolMitStunden), "BRZSymbolMitStunden")
          .Add(NameOf(Lohnart.BeschreibungZeitApp), "BeschreibungZeitApp")
          .Add(NameOf(Lohnart.DatevAusfallschluessel), "DatevAusfallschluessel")
          .Add(NameOf(Lohnart.DatevLohnart), "DatevLohnart")
        End With
      End If

      Return _DBColumnMapping
    End Get
  End Property

  Public Shared ReadOnly Property DBName As String
    Get
      Return "Nachka"
    End Get
  End Property

  Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
    Get
      Return _PropertiesFilter
    End Get
  End Property

  Private ReadOnly Property SQLInsertString As String
    Get
      ' Built once per filter state; the CollectionChanged handler empties the field again.
      If String.IsNullOrEmpty(_SQLInsertString) Then
        Dim sb = New StringBuilder()

        Dim dic = New Dictionary(Of String, String)
        For Each entry In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(entry.Key) Then
            dic.Add(entry.Key, entry.Value)
          End If
        Next
        ' RecordNr never appears in the insert, so no value is written to that column. Insert
        ' removes the matching parameter as well. Example with filter {Nummer, Bezeichnung}:
        ' "insert into <table> ([Nummer], [Bezeichnung]) values (@Nummer, @Bezeichnung)".
        dic.Remove(NameOf(Lohnart.RecordNr))

        Dim columns As List(Of String) = dic.Values.ToList()
        ' Parameter names are the property names, so they match the keys produced by
        ' CreateParamsDictFromEntity.
        Dim params As List(Of String) = dic.Keys.ToList()

        sb.Append("insert into " & DA.GetTableName(DBName, TableName))
        sb.Append(" ([" & String.Join("], [", columns) & "])")
        sb.Append(" values (@" & String.Join(", @", params) & ")")
        _SQLInsertString = sb.ToString
      End If

      Return _SQLInsertString
    End Get
  End Property

  Private ReadOnly Property SQLSelectString As String
    Get
      If String.IsNullOrEmpty(_SQLSelectString) Then
        Dim sb = New StringBuilder()

        Dim dic = New Dictionary(Of String, String)
        For Each entry In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(entry.Key) Then
            dic.Add(entry.Key, entry.Value)
          End If
        Next

        sb.Append("select ")
        For Each d In dic
          ' Each column is aliased as TableAlias plus property name, e.g. "NachkaLohnar.[Nummer]
          ' as [NachkaLohnarNummer]". CreateEntityFromDataReader looks up exactly these names.
          sb.Append(TableAlias & ".[" & d.Value & "] as [" & TableAlias & d.Key & "], ")
        Next
        ' Drops the trailing ", " left by the last loop pass.
        sb.Remove(sb.Length - 2, 2)
        ' The table gets the alias so where clauses from GetByNummer and GetByRecordNr can refer
        ' to TableAlias.[Column].
        sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
        _SQLSelectString = sb.ToString
      End If

      Return _SQLSelectString
    End Get
  End Property

  ''' <summary>
  ''' Holds only the set part. Update appends the where clause each time, so the cached string stays
  ''' reusable.
  ''' </summary>
  Private ReadOnly Property SQLUpdateString As String
    Get
      If String.IsNullOrEmpty(_SQLUpdateString) Then
        Dim sb = New StringBuilder()

        Dim dic = New Dictionary(Of String, String)
        For Each entry In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(entry.Key) Then
            dic.Add(entry.Key, entry.Value)
          End If
        Next
        ' RecordNr is excluded from the set list because it identifies the row in the where
        ' clause.
        dic.Remove(NameOf(Lohnart.RecordNr))

        sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
        For Each d In dic
          sb.Append("[" & d.Value & "]" & "=@" & d.Key & ", ")
        Next
        ' Drops the trailing ", ", giving e.g. "update <table> set [Nummer]=@Nummer,
        ' [Faktor]=@Faktor".
        sb.Remove(sb.Length - 2, 2)
        _SQLUpdateString = sb.ToString
      End If

      Return Me._SQLUpdateString
    End Get
  End Property

  Friend Shared ReadOnly Property TableAlias As String
    Get
      ' Left returns at most six characters: "Nachka" and "Lohnar" give "NachkaLohnar".
      Return Left(DBName, 6) & Left(TableName, 6)
    End Get
  End Property

  Public Shared ReadOnly Property TableName As String
    Get
      Return "Lohnarten"
    End Get
  End Property

#End Region 'Properties

#Region "Methoden"

  ''' <summary>
  ''' Any add, remove or clear on PropertiesFilter clears all three caches, so the next Insert,
  ''' GetList or Update builds SQL that matches the current filter.
  ''' </summary>
  Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
    ' SQL-Strings zurücksetzen
    Me._SQLInsertString = String.Empty
    Me._SQLSelectString = String.Empty
    Me._SQLUpdateString = String.Empty
  End Sub

#End Region 'Methoden

#Region "Konstruktoren"

  ''' <summary>
  ''' The handler ties the filter to the SQL caches. Without it, a filter change would leave stale
  ''' SQL in use.
  ''' </summary>
  Public Sub New(pDA As DataAccess)
    _DA = pDA

    ' Eventhandler erstmal entfernen, um mehrfaches registrieren zu vermeiden, wenn ein neuer Konstruktor aufgerufen wird.
    RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    ' EventHandler registrieren.
    AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
  End Sub

#End Region 'Konstruktoren

#Region "Funktionen"

  ''' <summary>
  ''' Passed as a delegate to DA.DBSelect to turn a reader row into an entity. Each property is set
  ''' only if its alias-prefixed column is present. With a filtered select, the other properties
  ''' keep their Lohnart defaults.
  ''' </summary>
  Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Lohnart
    ' Liste den Spaltennamen erzeugen
    Dim columnNames = New Integer(pDataReader.FieldCount - 1) {}.Select(Function(zero, i) pDataReader.GetName(i)).ToList()
    Dim index As Integer ' Index um den Wert einer Spalte aus dem pDataReader auszulesen

    ' Entity-Objekt erzeugen
    Dim entity = New Lohnart()
    With entity
      ' IndexOf returns -1 when the column is absent, so the property is skipped.
      index = columnNames.IndexOf(TableAlias & "RecordNr")
      If index >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "Nummer")
      If index >= 0 Then .Nummer = DataAccess.CStr(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "Bezeichnung")
      If index >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "Faktor")
      If index >= 0 Then .Faktor = DataAccess.CDbl(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "Festbetrag")
      If index >= 0 Then .Festbetrag = DataAccess.CDbl(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "ExportLohn")
      If index >= 0 Then .ExportLohn = DataAccess.CBool(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "StundenNichtRechnen")
      If index >= 0 Then .StundenNichtRechnen = DataAccess.CBool(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "LohnartTyp")
      If index >= 0 Then .LohnartTyp = DataAccess.CInt(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "Reihenfolge")
      If index >= 0 Then .Reihenfolge = DataAccess.CInt(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "IsDefault")
      If index >= 0 Then .IsDefault = DataAccess.CBool(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "BRZSymbol")
      If index >= 0 Then .BRZSymbol = DataAccess.CStr(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "BRZLohnart")
      If index >= 0 Then .BRZLohnart = DataAccess.CStr(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "BRZSymbolBezahlt")
      If index >= 0 Then .BRZSymbolBezahlt = DataAccess.CBool(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "BRZSymbolMitStunden")
      If index >= 0 Then .BRZSymbolMitStunden = DataAccess.CBool(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "BeschreibungZeitApp")
      If index >= 0 Then .BeschreibungZeitApp = DataAccess.CStr(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "DatevAusfallschluessel")
      If index >= 0 Then .DatevAusfallschluessel = DataAccess.CStr(pDataReader(index))
      index = columnNames.IndexOf(TableAlias & "DatevLohnart")
      If index >= 0 Then .DatevLohnart = DataAccess.CStr(pDataReader(index))
    End With

    Return entity
  End Function

  ''' <summary>
  ''' Keys are property names matching the @ parameters in the SQL strings. The same filter rule
  ''' applies, so the parameter set matches the columns in the built SQL. RecordNr is included when
  ''' allowed, and Insert and Update remove it.
  ''' </summary>
  Private Function CreateParamsDictFromEntity(pEntity As Lohnart) As Dictionary(Of String, Object)
    Dim dic As New Dictionary(Of String, Object)
    With dic
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.RecordNr)) Then .Add(NameOf(Lohnart.RecordNr), pEntity.RecordNr)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.Nummer)) Then .Add(NameOf(Lohnart.Nummer), pEntity.Nummer)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.Bezeichnung)) Then .Add(NameOf(Lohnart.Bezeichnung), pEntity.Bezeichnung)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.Faktor)) Then .Add(NameOf(Lohnart.Faktor), pEntity.Faktor)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.Festbetrag)) Then .Add(NameOf(Lohnart.Festbetrag), pEntity.Festbetrag)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.ExportLohn)) Then .Add(NameOf(Lohnart.ExportLohn), pEntity.ExportLohn)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.StundenNichtRechnen)) Then .Add(NameOf(Lohnart.StundenNichtRechnen), pEntity.StundenNichtRechnen)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.LohnartTyp)) Then .Add(NameOf(Lohnart.LohnartTyp), pEntity.LohnartTyp)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.Reihenfolge)) Then .Add(NameOf(Lohnart.Reihenfolge), pEntity.Reihenfolge)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.IsDefault)) Then .Add(NameOf(Lohnart.IsDefault), pEntity.IsDefault)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.BRZSymbol)) Then .Add(NameOf(Lohnart.BRZSymbol), pEntity.BRZSymbol)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.BRZLohnart)) Then .Add(NameOf(Lohnart.BRZLohnart), pEntity.BRZLohnart)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.BRZSymbolBezahlt)) Then .Add(NameOf(Lohnart.BRZSymbolBezahlt), pEntity.BRZSymbolBezahlt)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.BRZSymbolMitStunden)) Then .Add(NameOf(Lohnart.BRZSymbolMitStunden), pEntity.BRZSymbolMitStunden)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.BeschreibungZeitApp)) Then .Add(NameOf(Lohnart.BeschreibungZeitApp), pEntity.BeschreibungZeitApp)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.DatevAusfallschluessel)) Then .Add(NameOf(Lohnart.DatevAusfallschluessel), pEntity.DatevAusfallschluessel)
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(Lohnart.DatevLohnart)) Then .Add(NameOf(Lohnart.DatevLohnart), pEntity.DatevLohnart)
    End With
    Return dic
  End Function

  ''' <summary>
  ''' Uses its own SQL and ignores PropertiesFilter. The affected row count is not checked, so a
  ''' RecordNr with no row produces no message.
  ''' </summary>
  Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""

    Try
      Dim sql As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
      Dim param As New Dictionary(Of String, Object)
      param.Add("RecordNr", pintRecordNr)

      DA.DBNonQuery(DBName, sql, param)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

  Public Function GetByNummer(pstrNummer As String, ByRef prefstrErrMsg As String) As Lohnart
    Dim entity As Lohnart = Nothing
    prefstrErrMsg = ""

    Try
      ' With a null or empty number, rows whose Nummer is NULL also match. "" gives "where
      ' (NachkaLohnar.[Nummer] = @Nummer or NachkaLohnar.[Nummer] is null)"; "L1" gives "where
      ' (NachkaLohnar.[Nummer] = @Nummer)".
      Dim strAddSql As String = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(String.IsNullOrEmpty(pstrNummer), " or " & TableAlias & ".[Nummer] is null)", ")")
      Dim params As New Dictionary(Of String, Object)
      params.Add("Nummer", pstrNummer)

      ' GetList catches its own exceptions and returns an empty list with the message set. In that
      ' case the entity stays Nothing and the message is passed on. If several rows match, the
      ' first one returned wins.
      Dim list = Me.GetList(strAddSql, params, prefstrErrMsg)
      If list.Count > 0 Then
        entity = list(0)
      End If

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try

    Return entity
  End Function

  Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Lohnart
    Dim entity As Lohnart = Nothing
    prefstrErrMsg = ""

    Try
      ' The alias qualifies the column because the select string names the table by TableAlias.
      Dim strAddSql As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
      Dim params As New Dictionary(Of String, Object)
      params.Add("RecordNr", pintRecordNr)

      Dim list = Me.GetList(strAddSql, params, prefstrErrMsg)
      If list.Count > 0 Then
        entity = list(0)
      End If

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try

    Return entity
  End Function

  Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Lohnart)
    Dim lst As New List(Of Lohnart)
    prefstrErrMsg = ""

    Try
      ' pstrAddSQL follows after one space. An empty string selects every row.
      Dim strSQL = SQLSelectString & " " & pstrAddSQL
      ' OfType keeps only Lohnart items from the rows DBSelect returns. On any exception the empty
      ' list from above is returned.
      lst = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, CancellationToken.None).OfType(Of Lohnart).ToList()

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try

    Return lst
  End Function

  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Lohnart)
    ' No where clause and no parameters, so all rows are read under the current filter.
    Return Me.GetList("", Nothing, prefstrErrMsg)
  End Function

  Public Sub Insert(pEntity As Lohnart, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""

    Try
      Dim sql = SQLInsertString()
      Dim params = CreateParamsDictFromEntity(pEntity)

      ' The insert string has no @RecordNr, so this parameter would have no placeholder.
      params.Remove(NameOf(Lohnart.RecordNr))

      DA.DBNonQuery(DBName, sql, params)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

  Public Sub Update(pEntity As Lohnart, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""

    Try
      Dim sql = SQLUpdateString()
      ' Appended here rather than cached, so the cached set part stays unchanged.
      sql += " where [RecordNr] = @RecordNr"

      Dim params = CreateParamsDictFromEntity(pEntity)
      ' Removed and then re-added below, so @RecordNr is always supplied even when
      ' PropertiesFilter leaves RecordNr out.
      params.Remove(NameOf(Lohnart.RecordNr))

      Dim sqlParams = New Dictionary(Of String, Object)
      params.ToList().ForEach(Sub(kvp) sqlParams.Add(kvp.Key, kvp.Value))
      ' The filter does not apply here: the where clause always needs the entity's RecordNr.
      sqlParams.Add(NameOf(Lohnart.RecordNr), pEntity.RecordNr)

      DA.DBNonQuery(DBName, sql, sqlParams)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

#End Region 'Funktionen

End Class
