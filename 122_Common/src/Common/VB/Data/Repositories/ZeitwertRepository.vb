' Reads and writes Zeitwert entities in one of two tables, chosen by EnumZeitwertTabelle, through
' the DataAccess object passed to the constructor. DBColumnMapping lists the entity properties and
' their columns. PropertiesFilter narrows that list, and the insert, select and update texts built
' from it are cached per instance until the filter changes. Every public read goes through the
' private GetList, which appends a where clause to the cached select and lets
' CreateEntityFromDataReader turn each row into an entity using alias-prefixed column names. Write
' methods build their parameters with CreateParamsDictFromEntity, which applies the same filter,
' and the public methods catch exceptions and return the text in the ByRef message argument.
Imports System.Collections.Specialized
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

  Public Class ZeitwertRepository

#Region "Fields"

    ''' <summary>
    ''' Data access object supplied by the caller; every statement runs through it, and it also
    ''' resolves the full table name through GetTableName.
    ''' </summary>
    Private _DA As Classes.DataAccess

    ''' <summary>
    ''' Names of entity properties to include; an empty collection means all mapped columns. Any
    ''' change clears the cached SQL texts through the handler wired in the constructor.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

    ''' <summary>
    ''' Shared by all instances and built lazily on the first read of DBColumnMapping.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Cached SQL texts, where an empty string means not yet built or invalidated, so the property
    ''' getters rebuild them on next use.
    ''' </summary>
    Private _SQLInsertString As String = ""

    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""

    ''' <summary>
    ''' Selects the table this instance works on, which drives TableName and TableAlias and is
    ''' stamped on each entity read back.
    ''' </summary>
    Private _ZeitwertTabelle As EnumZeitwertTabelle

#End Region ' Fields

#Region "Constructor"

    Public Sub New(pDA As Classes.DataAccess, penuZeitwertTabelle As EnumZeitwertTabelle)
      _DA = pDA
      _ZeitwertTabelle = penuZeitwertTabelle

      ' Removing before adding keeps this pair of lines from subscribing the handler twice to the
      ' same collection.
      RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
      AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

    End Sub

#End Region ' Constructor

#Region "Properties"

    Private ReadOnly Property DA As Classes.DataAccess
      Get
        Return _DA
      End Get
    End Property

    ''' <summary>
    ''' Key is the entity property and SQL parameter name, value is the column name. All pairs are
    ''' identical here, but the generated SQL uses them separately, so a column name could change
    ''' through the value alone.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
      Get
        If IsNothing(_DBColumnMapping) Then
          _DBColumnMapping = New Dictionary(Of String, String)
          With _DBColumnMapping
            .Add("RecordNr", "RecordNr")
            .Add("PrjNr", "PrjNr")
            .Add("Reparatur", "Reparatur")
            .Add("Import", "Import")
            .Add("MitarbeiterNr", "MitarbeiterNr")
            .Add("LohnartNr", "LohnartNr")
            .Add("Beginn", "Beginn")
            .Add("Ende", "Ende")
            .Add("Tätigkeit", "Tätigkeit")
            .Add("Bemerkung", "Bemerkung")
            .Add("Quelle", "Quelle")
            .Add("Hinweis_Info", "Hinweis_Info")
            .Add("Hinweis_Zeit", "Hinweis_Zeit")
            .Add("Hinweis_Warnung", "Hinweis_Warnung")
            .Add("Hinweis_Fehler", "Hinweis_Fehler")
            .Add("GeprüftAm", "GeprüftAm")
            .Add("GeprüftVon", "GeprüftVon")
            .Add("DownloadAm", "DownloadAm")
            .Add("DownloadVon", "DownloadVon")
            .Add("ImportiertAm", "ImportiertAm")
            .Add("ImportiertVon", "ImportiertVon")
            .Add("ID_Zeitwert", "ID_Zeitwert")
            .Add("PosSchluessel", "PosSchluessel")
          End With
        End If
        Return _DBColumnMapping
      End Get
    End Property

    Public Shared ReadOnly Property DBName() As String
      Get
        Return "Nachka"
      End Get
    End Property

    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
      Get
        Return _PropertiesFilter
      End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
      Get
        ' Columns pass when the filter is empty or names them. Example with filter PrjNr and
        ' Beginn: insert into <table> ([PrjNr], [Beginn]) values (@PrjNr, @Beginn).
        If String.IsNullOrEmpty(_SQLInsertString) Then
          Dim strSQL As New Text.StringBuilder
          Dim dic As New Dictionary(Of String, String)
          ' put filtered columns into dictionary
          For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
              dic.Add(kvp.Key, kvp.Value)
            End If
          Next
          ' RecordNr is left out of both lists, matching Insert, which removes it from the
          ' parameters.
          dic.Remove("RecordNr")

          ' Values and Keys of one dictionary enumerate in matching order, so the i-th column
          ' pairs with the i-th parameter.
          Dim lstColumnNames As List(Of String) = dic.Values.ToList
          Dim lstParamNames As List(Of String) = dic.Keys.ToList

          strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
          strSQL.Append(" ([" & String.Join("], [", lstColumnNames) & "])")
          strSQL.Append(" values (@" & String.Join(", @", lstParamNames) & ")")

          _SQLInsertString = strSQL.ToString
        End If

        Return _SQLInsertString

      End Get
    End Property

    Private ReadOnly Property SQLSelectString As String
      Get
        ' Each column is aliased as TableAlias plus the property name, for example
        ' NachkaZeitwe.[PrjNr] as [NachkaZeitwePrjNr]; CreateEntityFromDataReader looks columns up
        ' by exactly these aliases. RecordNr is kept here so entities read back carry their key.
        If String.IsNullOrEmpty(_SQLSelectString) Then
          Dim strSQL As New Text.StringBuilder
          Dim dic As New Dictionary(Of String, String)

          ' put filtered columns into dictionary
          For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
              dic.Add(kvp.Key, kvp.Value)
            End If
          Next

          strSQL.Append("select ")
          For Each kvp As KeyValuePair(Of String, String) In dic
            strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
          Next
          ' Cuts the trailing comma and space left by the loop.
          strSQL.Remove(strSQL.Length - 2, 2)
          strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

          _SQLSelectString = strSQL.ToString
        End If

        Return _SQLSelectString

      End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
      Get
        ' Produces only the set part, for example update <table> set [PrjNr]=@PrjNr,
        ' [Beginn]=@Beginn. Update appends the where clause on RecordNr, and RecordNr is excluded
        ' so the key column itself is never assigned.
        If String.IsNullOrEmpty(_SQLUpdateString) Then
          Dim strSQL As New Text.StringBuilder
          Dim dic As New Dictionary(Of String, String)
          ' put filtered columns into dictionary
          For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
              dic.Add(kvp.Key, kvp.Value)
            End If
          Next
          dic.Remove("RecordNr")

          strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
          For Each kvp As KeyValuePair(Of String, String) In dic
            strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
          Next
          strSQL.Remove(strSQL.Length - 2, 2)

          _SQLUpdateString = strSQL.ToString
        End If

        Return _SQLUpdateString

      End Get
    End Property

    ''' <summary>
    ''' Example: Left("Nachka", 6) gives Nachka and Left("ZeitwertDownload", 6) gives Zeitwe, so the
    ''' alias is NachkaZeitwe. ZeitwertImport yields the same alias because both table names share
    ''' their first six letters.
    ''' </summary>
    Friend ReadOnly Property TableAlias As String
      Get
        Return Left(DBName, 6) & Left(TableName, 6)
      End Get
    End Property

    Public ReadOnly Property TableName() As String
      Get
        ' Any value other than Download or Import yields an empty table name, which then flows
        ' into GetTableName and TableAlias.
        Select Case ZeitwertTabelle
          Case EnumZeitwertTabelle.Download
            Return "ZeitwertDownload"
          Case EnumZeitwertTabelle.Import
            Return "ZeitwertImport"
          Case Else
            Return ""

        End Select

      End Get
    End Property

    Private ReadOnly Property ZeitwertTabelle As EnumZeitwertTabelle
      Get
        Return _ZeitwertTabelle
      End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Invalidates all three cached statements on any filter change, so the next insert, select or
    ''' update is rebuilt against the new filter.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
      _SQLInsertString = String.Empty
      _SQLSelectString = String.Empty
      _SQLUpdateString = String.Empty
    End Sub

#Region "CRUD-Methods"

    ''' <summary>
    ''' Deletes by key through a parameter. prefstrErrMsg is cleared first and is set only when an
    ''' exception is caught.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try
        Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"

        Dim params As New Dictionary(Of String, Object)
        params.Add("RecordNr", pintRecordNr)

        DA.DBNonQuery(DBName, strSQL, params)
        Return

      Catch ex As Exception
        ' The exception is turned into message text instead of being rethrown, so callers must
        ' check prefstrErrMsg.
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        Return
      End Try

    End Sub

    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Zeitwert

      Dim result As Zeitwert = Nothing

      prefstrErrMsg = ""

      Try
        ' The where clause uses TableAlias because the select text names the table by that alias.
        Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
        Dim params As New Dictionary(Of String, Object)
        params.Add("RecordNr", pintRecordNr)

        Dim resultList As List(Of Zeitwert) = GetList(strAddSQL, params, prefstrErrMsg)
        ' Only the first row is returned. Nothing comes back when no row matches or when GetList
        ' failed, and in the failure case prefstrErrMsg holds its message.
        If resultList.Count > 0 Then result = resultList.Item(0)

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return result

    End Function

    Public Function GetByUniqueColumns(pintID_Zeitwert As Integer, pstrPrjNr As String, pbolReparatur As Boolean, pstrMitarbeiterNr As String,
                                       pstrLohnartNr As String, pdatBeginn As Date, pdatEnde As Date, ByRef prefstrErrMsg As String) As Zeitwert

      Dim result As Zeitwert = Nothing

      prefstrErrMsg = ""

      Try
        ' Each condition matches rows where the column equals its parameter. When the argument is
        ' the empty value for its type (0, an empty string, False, or the 1/1/1900 date), rows
        ' with a null column match too. Example: ID 0 gives where (NachkaZeitwe.[ID_Zeitwert] =
        ' @ID_Zeitwert or NachkaZeitwe.[ID_Zeitwert] is null), while ID 5 gives where
        ' (NachkaZeitwe.[ID_Zeitwert] = @ID_Zeitwert). Both branches of If supply the closing
        ' parenthesis.
        Dim strAddSQL As String = "where (" & TableAlias & ".[ID_Zeitwert] = @ID_Zeitwert" & If(pintID_Zeitwert = 0, " or " & TableAlias & ".[ID_Zeitwert] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[Reparatur] = @Reparatur" & If(Not pbolReparatur, " or " & TableAlias & ".[Reparatur] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[MitarbeiterNr] = @MitarbeiterNr" & If(String.IsNullOrEmpty(pstrMitarbeiterNr), " or " & TableAlias & ".[MitarbeiterNr] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[LohnartNr] = @LohnartNr" & If(String.IsNullOrEmpty(pstrLohnartNr), " or " & TableAlias & ".[LohnartNr] is null)", ")")
        ' The 1/1/1900 test mirrors CreateEntityFromDataReader, which stores that date when the
        ' Beginn or Ende conversion yields Nothing.
        strAddSQL &= " and (" & TableAlias & ".[Beginn] = @Beginn" & If(pdatBeginn = #1/1/1900#, " or " & TableAlias & ".[Beginn] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[Ende] = @Ende" & If(pdatEnde = #1/1/1900#, " or " & TableAlias & ".[Ende] is null)", ")")
        ' Parameter keys match the @ names above without the @ sign.
        Dim params As New Dictionary(Of String, Object)
        params.Add("ID_Zeitwert", pintID_Zeitwert)
        params.Add("PrjNr", pstrPrjNr)
        params.Add("Reparatur", pbolReparatur)
        params.Add("MitarbeiterNr", pstrMitarbeiterNr)
        params.Add("LohnartNr", pstrLohnartNr)
        params.Add("Beginn", pdatBeginn)
        params.Add("Ende", pdatEnde)

        Dim resultList As List(Of Zeitwert) = GetList(strAddSQL, params, prefstrErrMsg)
        If resultList.Count > 0 Then result = resultList.Item(0)

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return result

    End Function

    ''' <summary>
    ''' Every query goes through here as the cached select text, a space and the caller's clause. On
    ''' error the empty list created above is returned and the message is set, so callers can use
    ''' Count without a null check.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Zeitwert)

      Dim result As New List(Of Zeitwert)

      prefstrErrMsg = ""

      Try
        Dim strSQL As String = SQLSelectString & " " & pstrAddSQL

        ' Rows are built by CreateEntityFromDataReader, and OfType keeps only Zeitwert items as a
        ' typed list.
        result = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Zeitwert).ToList

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
      End Try

      Return result

    End Function

    ''' <summary>
    ''' An empty clause with no parameters returns every row of the table, limited to the filtered
    ''' columns.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Zeitwert)

      Dim result As List(Of Zeitwert) = GetList("", Nothing, prefstrErrMsg)

      Return result

    End Function

    Public Function GetListByDownloadAm(pdatDownloadAm As Nullable(Of Date), ByRef prefstrErrMsg As String) As List(Of Zeitwert)

      prefstrErrMsg = ""

      Dim result As List(Of Zeitwert)

      Try
        ' With Nothing, the clause adds an is null test so rows without DownloadAm are found; with
        ' a date, only rows equal to it match.
        Dim strAddSQL As String = "where (" & TableAlias & ".[DownloadAm] = @DownloadAm" & If(IsNothing(pdatDownloadAm), " or " & TableAlias & ".[DownloadAm] is null)", ")")
        Dim params As New Dictionary(Of String, Object)
        params.Add("DownloadAm", pdatDownloadAm)
        result = GetList(strAddSQL, params, prefstrErrMsg)

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        ' Falls back to an empty list so callers get a list even after an exception.
        result = New List(Of Zeitwert)
      End Try

      Return result

    End Function

    Public Function GetListByImportiertAm(pdatImportiertAm As Nullable(Of Date), ByRef prefstrErrMsg As String) As List(Of Zeitwert)

      prefstrErrMsg = ""

      Dim result As List(Of Zeitwert)

      Try
        ' Same pattern as GetListByDownloadAm, applied to ImportiertAm.
        Dim strAddSQL As String = "where (" & TableAlias & ".[ImportiertAm] = @ImportiertAm" & If(IsNothing(pdatImportiertAm), " or " & TableAlias & ".[ImportiertAm] is null)", ")")
        Dim params As New Dictionary(Of String, Object)
        params.Add("ImportiertAm", pdatImportiertAm)
        result = GetList(strAddSQL, params, prefstrErrMsg)

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        result = New List(Of Zeitwert)
      End Try

      Return result

    End Function

    ''' <summary>
    ''' Uses the cached insert text, with parameters taken from the entity through the same filter.
    ''' RecordNr is removed because the insert statement has no RecordNr column or parameter.
    ''' </summary>
    Public Sub Insert(pEntity As Zeitwert, ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try
        Dim strSQL As String = SQLInsertString

        Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

        ' don't send value for primary key field
        params.Remove("RecordNr")

        DA.DBNonQuery(DBName, strSQL, params)
        Return

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        Return
      End Try

    End Sub

    Public Sub Update(pEntity As Zeitwert, ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try
        ' The key condition is added here rather than cached, since SQLUpdateString ends after the
        ' set list.
        Dim strSQL As String = SQLUpdateString
        strSQL = strSQL & " where [RecordNr] = @RecordNr"

        Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

        ' don't send value for primary key field
        params.Remove("RecordNr")

        ' RecordNr is added back last. The key parameter is therefore present even when the filter
        ' leaves RecordNr out and CreateParamsDictFromEntity never added it.
        Dim paramsMitPKey As New Dictionary(Of String, Object)
        ' kvp ist Key/Value-Pair-Objekt
        params.ToList.ForEach(Sub(kvp) paramsMitPKey.Add(kvp.Key, kvp.Value))
        ' jetzt wird der Primärschlüssel als Parameter hinzugefügt
        paramsMitPKey.Add("RecordNr", pEntity.RecordNr)

        DA.DBNonQuery(DBName, strSQL, paramsMitPKey)
        Return

      Catch ex As Exception
        prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        Return
      End Try

    End Sub

#End Region ' CRUD-Methods

#End Region ' Methods

#Region "Helper-Methods"

    ''' <summary>
    ''' Each property is added only when the filter is empty or names it, the same test the SQL
    ''' builders use, so parameter names line up with the generated statements. Keys must match the
    ''' DBColumnMapping keys.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As Zeitwert) As Dictionary(Of String, Object)
      Dim params As New Dictionary(Of String, Object)
      With params
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Import") Then .Add("Import", pEntity.Import)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitarbeiterNr") Then .Add("MitarbeiterNr", pEntity.MitarbeiterNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnartNr") Then .Add("LohnartNr", pEntity.LohnartNr)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Beginn") Then .Add("Beginn", pEntity.Beginn)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Ende") Then .Add("Ende", pEntity.Ende)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Tätigkeit") Then .Add("Tätigkeit", pEntity.Tätigkeit)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Quelle") Then .Add("Quelle", pEntity.Quelle)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Hinweis_Info") Then .Add("Hinweis_Info", pEntity.Hinweis_Info)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Hinweis_Zeit") Then .Add("Hinweis_Zeit", pEntity.Hinweis_Zeit)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Hinweis_Warnung") Then .Add("Hinweis_Warnung", pEntity.Hinweis_Warnung)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Hinweis_Fehler") Then .Add("Hinweis_Fehler", pEntity.Hinweis_Fehler)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeprüftAm") Then .Add("GeprüftAm", pEntity.GeprüftAm)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeprüftVon") Then .Add("GeprüftVon", pEntity.GeprüftVon)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DownloadAm") Then .Add("DownloadAm", pEntity.DownloadAm)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DownloadVon") Then .Add("DownloadVon", pEntity.DownloadVon)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImportiertAm") Then .Add("ImportiertAm", pEntity.ImportiertAm)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ImportiertVon") Then .Add("ImportiertVon", pEntity.ImportiertVon)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ID_Zeitwert") Then .Add("ID_Zeitwert", pEntity.ID_Zeitwert)
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosSchluessel") Then .Add("PosSchluessel", pEntity.PosSchluessel)
      End With
      Return params
    End Function

    ''' <summary>
    ''' Each property is set only if its alias-prefixed column is present in the row. Columns the
    ''' filter dropped from the select therefore keep the entity's default values.
    ''' </summary>
    Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Zeitwert

      ' Collects the result column names once so each IndexOf below can find a column's position,
      ' or -1 when it is absent.
      Dim lstColumns As List(Of String) = (From li In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(li)).ToList

      Dim iCol As Integer

      Dim result As New Zeitwert

      With result

        ' Stamps the entity with the table it was read from.
        .ZeitwertTabelle = ZeitwertTabelle

        iCol = lstColumns.IndexOf(TableAlias & "RecordNr")
        If iCol >= 0 Then .RecordNr = Classes.DataAccess.CInt(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "PrjNr")
        If iCol >= 0 Then .PrjNr = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Reparatur")
        If iCol >= 0 Then .Reparatur = Classes.DataAccess.CBool(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Import")
        If iCol >= 0 Then .Import = Classes.DataAccess.CBool(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "MitarbeiterNr")
        If iCol >= 0 Then .MitarbeiterNr = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "LohnartNr")
        If iCol >= 0 Then .LohnartNr = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Beginn")
        ' A Nothing result from the conversion becomes 1/1/1900, the value GetByUniqueColumns
        ' treats as no Beginn or Ende. The other dates below are assigned as converted.
        If iCol >= 0 Then .Beginn = If(Classes.DataAccess.CDate(pDataReader(iCol)), #1/1/1900#)
        iCol = lstColumns.IndexOf(TableAlias & "Ende")
        If iCol >= 0 Then .Ende = If(Classes.DataAccess.CDate(pDataReader(iCol)), #1/1/1900#)
        iCol = lstColumns.IndexOf(TableAlias & "Tätigkeit")
        If iCol >= 0 Then .Tätigkeit = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Bemerkung")
        If iCol >= 0 Then .Bemerkung = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Quelle")
        If iCol >= 0 Then .Quelle = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Hinweis_Info")
        If iCol >= 0 Then .Hinweis_Info = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Hinweis_Zeit")
        If iCol >= 0 Then .Hinweis_Zeit = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Hinweis_Warnung")
        If iCol >= 0 Then .Hinweis_Warnung = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "Hinweis_Fehler")
        If iCol >= 0 Then .Hinweis_Fehler = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "GeprüftAm")
        If iCol >= 0 Then .GeprüftAm = Classes.DataAccess.CDate(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "GeprüftVon")
        If iCol >= 0 Then .GeprüftVon = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "DownloadAm")
        If iCol >= 0 Then .DownloadAm = Classes.DataAccess.CDate(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "DownloadVon")
        If iCol >= 0 Then .DownloadVon = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "ImportiertAm")
        If iCol >= 0 Then .ImportiertAm = Classes.DataAccess.CDate(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "ImportiertVon")
        If iCol >= 0 Then .ImportiertVon = Classes.DataAccess.CStr(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "ID_Zeitwert")
        If iCol >= 0 Then .ID_Zeitwert = Classes.DataAccess.CInt(pDataReader(iCol))
        iCol = lstColumns.IndexOf(TableAlias & "PosSchluessel")
        If iCol >= 0 Then .PosSchluessel = Classes.DataAccess.CStr(pDataReader(iCol))
      End With

      Return result

    End Function

#End Region

  End Class

End Namespace
