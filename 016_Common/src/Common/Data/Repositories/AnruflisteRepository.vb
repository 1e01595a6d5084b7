' Reads and writes rows of the call-list table (Anrufliste) in the database named by DBName, and
' maps each row to an Entities.Anrufliste object. DBColumnMapping drives everything: the cached
' insert, select and update SQL strings are built from its entries, CreateParamsDictFromEntity
' fills the matching @parameters, and CreateEntityFromDataReader reads results back by aliased
' column name. PropertiesFilter narrows all three to a subset of columns, and any change to it
' clears the cached SQL so the next use rebuilds it. Each public query builds only a WHERE clause
' plus parameters and hands them to the private GetList. Errors never escape: each public method
' catches them and reports the message through its ByRef prefstrErrMsg argument.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports Common.Classes
Imports Common.Classes.Transactions
Imports Common.Data.Entities

Namespace Common.Data.Repositories

''' <summary>
''' Repository for one table. An instance holds the DataAccess it was built with, a column filter,
''' and SQL strings cached for that filter, so instances with different filters can be used side by
''' side, as Insert does.
''' </summary>
Public Class AnruflisteRepository

#Region "private fields"

    ''' <summary>
    ''' Set once in New and read only through DA; every query and command in this class runs through
    ''' it.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' The three SQL caches. An empty string means "build it on the next read";
    ''' Evt_PropertiesFilter_CollectionChanged resets all three to empty.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""

#End Region 'private fields

#Region "public properties"

    ''' <summary>
    ''' Returns the DataAccess passed to New, unchanged.
    ''' </summary>
    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    .Add("RecordNr", "RecordNr")
                    .Add("KundenNr", "KundenNr")
                    .Add("KundenArt", "KundenArt")
                    .Add("Datum", "Datum")
                    .Add("ReparaturNr", "ReparaturNr")
                    .Add("ProjektNr", "ProjektNr")
                    .Add("BaustellenNr", "BaustellenNr")
                    .Add("AnsprechNr", "AnsprechNr")
                    .Add("Titel", "Titel")
                    .Add("Notiz", "Notiz")
                    .Add("Benutzer", "Benutzer")
                    .Add("TelNrBenutzer", "TelNrBenutzer")
                    .Add("BenutzerNummer", "BenutzerNummer")
                    .Add("KundenNameOrt", "KundenNameOrt")
                    .Add("BenutzerNrRueckruf", "BenutzerNrRueckruf")
                    .Add("DatumRueckruf", "DatumRueckruf")
                    .Add("TelefonNummer", "TelefonNummer")
                    .Add("Status", "Status")
                    .Add("CallGUID", "CallGUID")
                    .Add("AnrufID", "AnrufID")
                    .Add("AnruflisteGUID", "AnruflisteGUID")
                    .Add("ErstelltAm", "ErstelltAm")
                    .Add("BearbeitetAm", "BearbeitetAm")
                    .Add("ErstelltVon", "ErstelltVon")
                    .Add("BearbeitetVon", "BearbeitetVon")
                End With
            End If
            Return _DBColumnMapping
        End Get
    End Property

    ''' <summary>
    ''' Database name passed to DA.GetTableName and to every DA call. It is also the first part of
    ''' TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName() As String
        Get
            Return "Tat"
        End Get
    End Property

    ''' <summary>
    ''' Empty means every mapped column is used. Otherwise only the keys listed here appear in the
    ''' insert, select and update SQL and in the parameter dictionary. New subscribes to
    ''' CollectionChanged, so Add, Remove or Clear drop the cached SQL.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)

    Private ReadOnly Property SQLInsertString As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim sblInsertString = New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dicColumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is left out of the column list. Insert removes the same key from its
                ' parameters, so the statement and the parameter set agree. Remove does nothing
                ' when the filter had already excluded it.
                dicColumns.Remove("RecordNr")
                Dim lstColumnsQuoted = dicColumns.Values.ToList
                Dim lstColumnsParam = dicColumns.Keys.ToList
                sblInsertString.Append("insert into " & DA.GetTableName(DBName, TableName))
                sblInsertString.Append(" ([" & String.Join("], [", lstColumnsQuoted) & "])")
                sblInsertString.Append(" values (@" & String.Join(", @", lstColumnsParam) & ")")
                _SQLInsertString = sblInsertString.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Builds "select &lt;alias&gt;.[col] as [&lt;alias&gt;&lt;key&gt;], ... from &lt;table&gt; as
    ''' &lt;alias&gt;" once per filter and caches it without any row limit. pintMaxCount is applied
    ''' on each read and is never cached.
    ''' </summary>
    Private ReadOnly Property SQLSelectString(Optional pintMaxCount As Integer = 0) As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim sblSelectString = New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dicColumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                sblSelectString.Append("select ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumns
                    ' Each column is aliased as TableAlias plus the key, for example
                    ' "TatAnrufl.[KundenNr] as [TatAnruflKundenNr]". CreateEntityFromDataReader
                    ' looks up exactly these aliased names.
                    sblSelectString.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                Next
                ' Cuts the trailing ", " left by the last column. This assumes the loop appended
                ' at least one column, so a non-empty filter must name at least one mapped key.
                sblSelectString.Remove(sblSelectString.Length - 2, 2)
                sblSelectString.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = sblSelectString.ToString
            End If
            ' A positive limit is spliced in after "select ". With pintMaxCount = 1, "select
            ' TatAnrufl.[RecordNr] ..." becomes "select top 1 TatAnrufl.[RecordNr] ...". Zero or a
            ' negative value returns the cached string without a limit.
            If pintMaxCount > 0 Then
                Return "select top " & pintMaxCount.ToString & " " & _SQLSelectString.Substring("select ".Length)
            End If
            Return _SQLSelectString
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim sblUpdateString = New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dicColumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                dicColumns.Remove("RecordNr")
                sblUpdateString.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumns
                    sblUpdateString.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                ' Removes the final ", ". As with the select, the filter must leave at least one
                ' column besides RecordNr.
                sblUpdateString.Remove(sblUpdateString.Length - 2, 2)
                _SQLUpdateString = sblUpdateString.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Up to six characters of each name. "Tat" gives "Tat" and "Anrufliste" gives "Anrufl", so the
    ''' alias is "TatAnrufl". It prefixes the column aliases in the select, the WHERE clauses built
    ''' by the query methods, and the lookups in CreateEntityFromDataReader, so all three must
    ''' agree.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias() As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName() As String
        Get
            Return "Anrufliste"
        End Get
    End Property

#End Region 'public properties

#Region "private methods"

    ''' <summary>
    ''' Runs on any change to PropertiesFilter. It empties all three caches, so the next read of
    ''' SQLInsertString, SQLSelectString or SQLUpdateString rebuilds it against the new filter.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

#End Region 'private methods

#Region "public methods"

    ''' <summary>
    ''' Stores the DataAccess and hooks the filter-change handler. Removing the handler before
    ''' adding it means at most one subscription exists, so each filter change clears the caches
    ''' once.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Maps one reader row to a new entity. It collects the row's column names, then for each
    ''' mapped property looks up TableAlias plus the property name. A column missing from the row,
    ''' for example because a filtered select left it out, leaves that property at its default.
    ''' Shared so it can be passed as a delegate to DA.DBSelect.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Anrufliste
        ' An integer array of length FieldCount is used only for its indexes: Select's second
        ' lambda argument supplies each index to GetName. With FieldCount = 3 this produces the
        ' three column names in reader order. With zero columns the array is empty and no property
        ' is set.
        Dim lstColumns As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(x, intIndex) pDataReader.GetName(intIndex)).ToList

        Dim intColumnIndex As Integer
        Dim typAnrufliste As New Entities.Anrufliste
        With typAnrufliste

            ' IndexOf returns -1 when the alias is absent, for example when a filter excluded
            ' RecordNr. That is the only reason the assignment is skipped.
            intColumnIndex = lstColumns.IndexOf(TableAlias & "RecordNr")
            If intColumnIndex >= 0 Then
                .RecordNr = DataAccess.CInt(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "KundenNr")
            If intColumnIndex >= 0 Then
                .KundenNr = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "KundenArt")
            If intColumnIndex >= 0 Then
                .KundenArt = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "Datum")
            If intColumnIndex >= 0 Then
                .Datum = DataAccess.CDate(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "ReparaturNr")
            If intColumnIndex >= 0 Then
                .ReparaturNr = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "ProjektNr")
            If intColumnIndex >= 0 Then
                .ProjektNr = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "BaustellenNr")
            If intColumnIndex >= 0 Then
                .BaustellenNr = DataAccess.CInt(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "AnsprechNr")
            If intColumnIndex >= 0 Then
                .AnsprechNr = DataAccess.CInt(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "Titel")
            If intColumnIndex >= 0 Then
                .Titel = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "Notiz")
            If intColumnIndex >= 0 Then
                .Notiz = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "Benutzer")
            If intColumnIndex >= 0 Then
                .Benutzer = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "TelNrBenutzer")
            If intColumnIndex >= 0 Then
                .TelNrBenutzer = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "BenutzerNummer")
            If intColumnIndex >= 0 Then
                .BenutzerNummer = DataAccess.CInt(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "KundenNameOrt")
            If intColumnIndex >= 0 Then
                .KundenNameOrt = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "BenutzerNrRueckruf")
            If intColumnIndex >= 0 Then
                .BenutzerNrRueckruf = DataAccess.CInt(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "DatumRueckruf")
            If intColumnIndex >= 0 Then
                .DatumRueckruf = DataAccess.CDate(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "TelefonNummer")
            If intColumnIndex >= 0 Then
                .TelefonNummer = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "Status")
            If intColumnIndex >= 0 Then
                .Status = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "CallGUID")
            If intColumnIndex >= 0 Then
                .CallGUID = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "AnrufID")
            If intColumnIndex >= 0 Then
                .AnrufID = DataAccess.CInt(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "AnruflisteGUID")
            If intColumnIndex >= 0 Then
                .AnruflisteGUID = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "ErstelltAm")
            If intColumnIndex >= 0 Then
                .ErstelltAm = DataAccess.CDate(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "BearbeitetAm")
            If intColumnIndex >= 0 Then
                .BearbeitetAm = DataAccess.CDate(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "ErstelltVon")
            If intColumnIndex >= 0 Then
                .ErstelltVon = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
            intColumnIndex = lstColumns.IndexOf(TableAlias & "BearbeitetVon")
            If intColumnIndex >= 0 Then
                .BearbeitetVon = DataAccess.CStr(pDataReader.Item(intColumnIndex))
            End If
        End With
        Return typAnrufliste
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As Entities.Anrufliste) As Dictionary(Of String, Object)

        Dim dicParams = New Dictionary(Of String, Object)
        With dicParams
            ' RecordNr is added like any other property. Insert drops it, and Update moves it to
            ' the end for its WHERE clause.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
                .Add("RecordNr", pEntity.RecordNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNr") Then
                .Add("KundenNr", pEntity.KundenNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenArt") Then
                .Add("KundenArt", pEntity.KundenArt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then
                .Add("Datum", pEntity.Datum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ReparaturNr") Then
                .Add("ReparaturNr", pEntity.ReparaturNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektNr") Then
                .Add("ProjektNr", pEntity.ProjektNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BaustellenNr") Then
                .Add("BaustellenNr", pEntity.BaustellenNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsprechNr") Then
                .Add("AnsprechNr", pEntity.AnsprechNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Titel") Then
                .Add("Titel", pEntity.Titel)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notiz") Then
                .Add("Notiz", pEntity.Notiz)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Benutzer") Then
                .Add("Benutzer", pEntity.Benutzer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TelNrBenutzer") Then
                .Add("TelNrBenutzer", pEntity.TelNrBenutzer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNummer") Then
                .Add("BenutzerNummer", pEntity.BenutzerNummer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNameOrt") Then
                .Add("KundenNameOrt", pEntity.KundenNameOrt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNrRueckruf") Then
                .Add("BenutzerNrRueckruf", pEntity.BenutzerNrRueckruf)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumRueckruf") Then
                .Add("DatumRueckruf", pEntity.DatumRueckruf)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TelefonNummer") Then
                .Add("TelefonNummer", pEntity.TelefonNummer)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Status") Then
                .Add("Status", pEntity.Status)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CallGUID") Then
                .Add("CallGUID", pEntity.CallGUID)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnrufID") Then
                .Add("AnrufID", pEntity.AnrufID)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnruflisteGUID") Then
                .Add("AnruflisteGUID", pEntity.AnruflisteGUID)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltAm") Then
                .Add("ErstelltAm", pEntity.ErstelltAm)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then
                .Add("BearbeitetAm", pEntity.BearbeitetAm)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltVon") Then
                .Add("ErstelltVon", pEntity.ErstelltVon)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then
                .Add("BearbeitetVon", pEntity.BearbeitetVon)
            End If
        End With

        Return dicParams

    End Function

    ''' <summary>
    ''' Deletes one call-list row and, when the row carries an AnruflisteGUID, the rows in the
    ''' Erinnerungen table that reference that GUID. The two deletes run in a transaction scope; the
    ''' GUID lookup runs before the scope is opened.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = "select AnruflisteGUID from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim dicParamsSelect = New Dictionary(Of String, Object)
            dicParamsSelect.Add("RecordNr", pintRecordNr)
            ' A missing row or an empty GUID gives an empty string, and the Erinnerungen delete is
            ' skipped. The main-table delete still runs; for a missing row it matches nothing.
            Dim strAnruflisteGUID As String = DataAccess.CStr(DA.DBScalar(DBName, strSQL, dicParamsSelect))
            Using scope As ITransactionScope = TransactionScopeFactory.CreateScope()
                If Not String.IsNullOrEmpty(strAnruflisteGUID) Then
                    ' The Erinnerungen rows are deleted before the parent row, while the GUID is
                    ' still in hand. The database name is the literal "Tat", the same value that
                    ' DBName returns.
                    strSQL = "delete from " & DA.GetTableName("Tat", "Erinnerungen") & " where [AnruflisteGUID] = @AnruflisteGUID"
                    dicParamsSelect.Clear()
                    dicParamsSelect.Add("AnruflisteGUID", strAnruflisteGUID)
                    DA.DBNonQuery("Tat", strSQL, dicParamsSelect)
                End If
                strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                dicParamsSelect.Clear()
                dicParamsSelect.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParamsSelect)
                ' Reached only when both deletes have run without an exception. Any exception
                ' skips Complete and is caught below.
                scope.Complete()
            End Using

        Catch ex As Exception
            ' All failures end here. The caller must test prefstrErrMsg, because nothing is
            ' thrown.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Function GetByAnrufIDAndTelNr(pAnrufID As Integer,
                                         pTelNr As String,
                                         ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByAnrufIDAndTelNr = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[AnrufID] = @AnrufID" &
                                      If(pAnrufID = 0, " or " & TableAlias & ".[AnrufID] is null)", ")")
            strAddSQL &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" &
                         If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("AnrufID", pAnrufID)
            dicParams.Add("TelefonNummer", pTelNr)
            ' A limit of 1 puts "top 1" into the select. GetList catches its own errors and
            ' returns an empty list, so a failure shows up as Nothing plus a non-empty
            ' prefstrErrMsg.
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByAnrufIDAndTelNr = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row with the given AnruflisteGUID, or Nothing. An empty or Nothing GUID
    ''' also matches rows whose GUID is NULL. Insert uses this method to read back the RecordNr of a
    ''' row it has just written.
    ''' </summary>
    Public Function GetByAnruflisteGUID(pstrAnruflisteGUID As String,
                                                    ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByAnruflisteGUID = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[AnruflisteGUID] = @AnruflisteGUID" &
                                      If(String.IsNullOrEmpty(pstrAnruflisteGUID), " or " & TableAlias & ".[AnruflisteGUID] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("AnruflisteGUID", pstrAnruflisteGUID)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByAnruflisteGUID = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row with the given CallGUID, or Nothing. An empty or Nothing value also
    ''' matches NULL.
    ''' </summary>
    Public Function GetByCallGUID(pCallGUID As String,
                                  ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByCallGUID = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[CallGUID] = @CallGUID" &
                                      If(String.IsNullOrEmpty(pCallGUID), " or " & TableAlias & ".[CallGUID] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("CallGUID", pCallGUID)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByCallGUID = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row whose Datum equals the given value, or Nothing. A Nothing date adds
    ''' "or Datum is null" to the clause. The comparison is an exact equality on the stored value,
    ''' not a range.
    ''' </summary>
    Public Function GetByDatum(pdatDatum As Date?,
                               ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByDatum = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[Datum] = @Datum" &
                                      If(IsNothing(pdatDatum), " or " & TableAlias & ".[Datum] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("Datum", pdatDatum)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByDatum = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row matching both date and phone number, or Nothing. A Nothing date or an
    ''' empty phone number widens that part of the clause to include NULL.
    ''' </summary>
    Public Function GetByDatumTelNr(pdatDatum As Date?,
                                    pTelNr As String,
                                    ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByDatumTelNr = Nothing
        prefstrErrMsg = ""
        Try
            ' With both values given, the clause is (Datum = @Datum) AND (TelefonNummer =
            ' @TelefonNummer).
            Dim strAddSQL As String = "where (" & TableAlias & ".[Datum] = @Datum" &
                                      If(IsNothing(pdatDatum), " or " & TableAlias & ".[Datum] is null)", ")")
            strAddSQL &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("Datum", pdatDatum)
            dicParams.Add("TelefonNummer", pTelNr)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByDatumTelNr = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the row with this RecordNr, or Nothing. Unlike the other lookups, no NULL branch is
    ''' added, so 0 matches only a RecordNr of 0.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer,
                                  ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByRecordNr = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByRecordNr = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first row matching both status and phone number, or Nothing. An empty status or
    ''' phone number also matches NULL in that column.
    ''' </summary>
    Public Function GetByTelNrAndStatus(pStatus As String,
                                        pTelNr As String,
                                        ByRef prefstrErrMsg As String) As Entities.Anrufliste
        GetByTelNrAndStatus = Nothing
        prefstrErrMsg = ""
        Try
            ' With both values given, the clause is (Status = @Status) AND (TelefonNummer =
            ' @TelefonNummer).
            Dim strAddSQL As String = "where (" & TableAlias & ".[Status] = @Status" &
                                      If(String.IsNullOrEmpty(pStatus), " or " & TableAlias & ".[Status] is null)", ")")
            strAddSQL &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("Status", pStatus)
            dicParams.Add("TelefonNummer", pTelNr)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 1)
            If lstAnrufliste.Count > 0 Then
                GetByTelNrAndStatus = lstAnrufliste(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns all matching rows, with no limit because the count passed is 0. On an exception the
    ''' result stays Nothing, not an empty list, so callers must check for Nothing as well as for
    ''' prefstrErrMsg. An AnrufID of 0 also matches NULL.
    ''' </summary>
    Public Function GetByTelNrStatusAnrufID(pStatus As String,
                                            pTelNr As String,
                                            pAnrufID As Integer,
                                            ByRef prefstrErrMsg As String) As List(Of Entities.Anrufliste)
        GetByTelNrStatusAnrufID = Nothing
        prefstrErrMsg = ""
        Try
            ' With all three values given, the clause is (Status = @Status) AND (TelefonNummer =
            ' @TelefonNummer) AND (AnrufID = @AnrufID).
            Dim strAddSQL As String = "where (" & TableAlias & ".[Status] = @Status" &
                                      If(String.IsNullOrEmpty(pStatus), " or " & TableAlias & ".[Status] is null)", ")")
            strAddSQL &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
            strAddSQL &= " AND (" & TableAlias & ".[AnrufID] = @AnrufID" & If(pAnrufID = 0, " or " & TableAlias & ".[AnrufID] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("Status", pStatus)
            dicParams.Add("TelefonNummer", pTelNr)
            dicParams.Add("AnrufID", pAnrufID)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, 0)
            GetByTelNrStatusAnrufID = lstAnrufliste
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Shared worker for every query. It prefixes the clause with the filtered select, with "top n"
    ''' when pintMaxCount &gt; 0, and maps each row through CreateEntityFromDataReader. OfType keeps
    ''' only Anrufliste items from the DBSelect result. On error it sets prefstrErrMsg and returns
    ''' an empty list, never Nothing.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String,
                             pdicParams As Dictionary(Of String, Object),
                             ByRef prefstrErrMsg As String,
                             pintMaxCount As Integer) As List(Of Entities.Anrufliste)
        prefstrErrMsg = ""
        Try
            ' The clause is joined with a single space and must start with "where" or be empty. An
            ' empty clause leaves "select ... from <table> as TatAnrufl " with a trailing space.
            Dim strSQL As String = SQLSelectString(pintMaxCount) & " " & pstrAddSQL
            Dim lstResult As List(Of Entities.Anrufliste) =
            DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.Anrufliste)().ToList()
            Return lstResult
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Entities.Anrufliste)
        End Try
    End Function

    ''' <summary>
    ''' Returns every row, limited only by pintMaxCount. It passes an empty clause and Nothing for
    ''' the parameters.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String,
                            Optional pintMaxCount As Integer = 0) As List(Of Entities.Anrufliste)
        GetList = GetList("", Nothing, prefstrErrMsg, pintMaxCount)
    End Function

    ''' <summary>
    ''' Returns a user's calls, newest first. A BenutzerNummer of 0 also matches NULL. pstrStatus
    ''' chooses an extra status condition. "Alle" can exclude "Eingehend" and/or "Archiv" rows,
    ''' depending on the two flags. "Eingehend" with the first flag matches only "Eingehend
    ''' Angenommen"; without it, it matches either "Eingehend" or "Eingehend Angenommen".
    ''' "Ausgehend" matches that status. Any other value adds no status condition.
    ''' </summary>
    Public Function GetListByBenutzerNummer(pintBenutzerNummer As Integer,
                                            pbolEntgangeneNichtAnzeigen As Boolean,
                                            pbolTelefonNotizenNichtAnzeigen As Boolean,
                                            pstrStatus As String,
                                            ByRef prefstrErrMsg As String,
                                            Optional pintMaxCount As Integer = 0) As List(Of Entities.Anrufliste)
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[BenutzerNummer] = @BenutzerNummer" &
                                      If(pintBenutzerNummer = 0, " or " & TableAlias & ".[BenutzerNummer] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("BenutzerNummer", pintBenutzerNummer)
            Select Case pstrStatus
                Case "Alle"
                    If pbolEntgangeneNichtAnzeigen Then
                        strAddSQL &= " and " & TableAlias & ".[Status] <> @Eingehend"
                        dicParams.Add("Eingehend", "Eingehend")
                    End If
                    If pbolTelefonNotizenNichtAnzeigen Then
                        strAddSQL &= " and " & TableAlias & ".[Status] <> @Archiv"
                        dicParams.Add("Archiv", "Archiv")
                    End If
                Case "Eingehend"
                    If pbolEntgangeneNichtAnzeigen Then
                        strAddSQL &= " and " & TableAlias & ".[Status] = @Eingehend"
                        ' The parameter named @Eingehend is bound to "Eingehend Angenommen" here,
                        ' so the clause Status = @Eingehend selects only rows with that value.
                        dicParams.Add("Eingehend", "Eingehend Angenommen")
                    Else
                        strAddSQL &= " and (" & TableAlias & ".[Status] = @Eingehend or " & TableAlias & ".[Status] = @EingehendAngenommen)"
                        dicParams.Add("Eingehend", "Eingehend")
                        dicParams.Add("EingehendAngenommen", "Eingehend Angenommen")
                    End If
                Case "Ausgehend"
                    strAddSQL &= " and " & TableAlias & ".[Status] = @Ausgehend"
                    dicParams.Add("Ausgehend", "Ausgehend")
            End Select
            ' The ORDER BY has to come after every condition, because GetList appends nothing
            ' after the clause. The "top n" for pintMaxCount is applied to this descending date
            ' order.
            strAddSQL &= " order by datum desc"
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, pintMaxCount)
            GetListByBenutzerNummer = lstAnrufliste
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            GetListByBenutzerNummer = New List(Of Entities.Anrufliste)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows for one customer number and customer kind, up to pintMaxCount. An empty value
    ''' in either argument also matches NULL in that column.
    ''' </summary>
    Public Function GetListByKundenNr(pstrKundenNr As String,
                                      pstrKundenArt As String,
                                      ByRef prefstrErrMsg As String,
                                      Optional pintMaxCount As Integer = 0) As List(Of Entities.Anrufliste)
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[KundenNr] = @KundenNr" &
                                      If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[KundenArt] = @KundenArt" &
                         If(String.IsNullOrEmpty(pstrKundenArt), " or " & TableAlias & ".[KundenArt] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)
            dicParams.Add("KundenArt", pstrKundenArt)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, pintMaxCount)
            GetListByKundenNr = lstAnrufliste
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            GetListByKundenNr = New List(Of Entities.Anrufliste)
        End Try
    End Function

    ''' <summary>
    ''' Like GetListByKundenNr, but it also keeps only rows with Datum on or after pstrDatumVon. The
    ''' date is passed as a string parameter, so the database converts it for the &gt;= comparison,
    ''' and a Nothing or unparsable value affects the whole query.
    ''' </summary>
    Public Function GetListByKundenNrDatumVon(pstrKundenNr As String,
                                      pstrKundenArt As String,
                                      pstrDatumVon As String,
                                      ByRef prefstrErrMsg As String,
                                      Optional pintMaxCount As Integer = 0) As List(Of Entities.Anrufliste)
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[KundenNr] = @KundenNr" &
                                      If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[KundenArt] = @KundenArt" &
                         If(String.IsNullOrEmpty(pstrKundenArt), " or " & TableAlias & ".[KundenArt] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Datum] >= @Datum)"
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)
            dicParams.Add("KundenArt", pstrKundenArt)
            dicParams.Add("Datum", pstrDatumVon)
            Dim lstAnrufliste As List(Of Entities.Anrufliste) = GetList(strAddSQL, dicParams, prefstrErrMsg, pintMaxCount)
            GetListByKundenNrDatumVon = lstAnrufliste
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            GetListByKundenNrDatumVon = New List(Of Entities.Anrufliste)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows for one project number, up to pintMaxCount. An empty value also matches NULL.
    ''' </summary>
    Public Function GetListByProjektNr(pstrProjektNr As String,
                                       ByRef prefstrErrMsg As String,
                                       Optional pintMaxCount As Integer = 0) As List(Of Entities.Anrufliste)
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[ProjektNr] = @ProjektNr" &
                                      If(String.IsNullOrEmpty(pstrProjektNr), " or " & TableAlias & ".[ProjektNr] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("ProjektNr", pstrProjektNr)
            GetListByProjektNr = GetList(strAddSQL, dicParams, prefstrErrMsg, pintMaxCount)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            GetListByProjektNr = New List(Of Entities.Anrufliste)
        End Try
    End Function

    ''' <summary>
    ''' Returns rows for one repair number, up to pintMaxCount. An empty value also matches NULL.
    ''' </summary>
    Public Function GetListByReparaturNr(pstrReparaturNr As String,
                                         ByRef prefstrErrMsg As String,
                                         Optional pintMaxCount As Integer = 0) As List(Of Entities.Anrufliste)
        prefstrErrMsg = ""
        Try
            Dim strAddSQL As String = "where (" & TableAlias & ".[ReparaturNr] = @ReparaturNr" &
                                      If(String.IsNullOrEmpty(pstrReparaturNr), " or " & TableAlias & ".[ReparaturNr] is null)", ")")
            Dim dicParams = New Dictionary(Of String, Object)
            dicParams.Add("ReparaturNr", pstrReparaturNr)
            GetListByReparaturNr = GetList(strAddSQL, dicParams, prefstrErrMsg, pintMaxCount)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            GetListByReparaturNr = New List(Of Entities.Anrufliste)
        End Try
    End Function

    Public Sub Insert(pEntity As Entities.Anrufliste,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The fresh GUID is the only value this method can rely on to find the new row again.
            ' It is set before the parameters are built so that the insert includes it, provided
            ' the filter is empty or names AnruflisteGUID.
            pEntity.AnruflisteGUID = System.Guid.NewGuid.ToString
            pEntity.ErstelltAm = Date.Now
            pEntity.ErstelltVon = Environment.MachineName & "\" & Environment.UserName
            Dim strSQL As String = SQLInsertString
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Matches SQLInsertString, which leaves RecordNr out of its column list.
            dicParams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, dicParams)
            ' A second repository, filtered to "RecordNr", selects just that column. Using a
            ' separate instance leaves this instance's filter and cached SQL untouched.
            Dim Anrufliste As New AnruflisteRepository(DA)
            Anrufliste.PropertiesFilter.Add("RecordNr")
            Dim objAnrufliste As Entities.Anrufliste = Anrufliste.GetByAnruflisteGUID(pEntity.AnruflisteGUID, prefstrErrMsg)
            ' If the read-back fails, prefstrErrMsg already holds its message, and the method
            ' returns with RecordNr unchanged even though the insert succeeded.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return
            ' When no row is found, RecordNr keeps whatever value the caller supplied.
            If Not IsNothing(objAnrufliste) Then
                pEntity.RecordNr = objAnrufliste.RecordNr
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub Update(pEntity As Entities.Anrufliste,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            pEntity.BearbeitetAm = Date.Now
            pEntity.BearbeitetVon = Environment.MachineName & "\" & Environment.UserName
            Dim strSQL As String = SQLUpdateString
            ' Appended to the cached string on each call, so the cache itself never carries a
            ' WHERE clause.
            strSQL &= " where [RecordNr] = @RecordNr"
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            dicParams.Remove("RecordNr")
            Dim dicParamsUpdate = New Dictionary(Of String, Object)
            ' The filtered values are copied into a new dictionary, and RecordNr is added last.
            ' This keeps @RecordNr even when the filter excluded RecordNr from
            ' CreateParamsDictFromEntity, for example with a filter of just "Status", so the WHERE
            ' clause always has its parameter.
            dicParams.ToList.ForEach(Sub(kvp) dicParamsUpdate.Add(kvp.Key, kvp.Value))
            dicParamsUpdate.Add("RecordNr", pEntity.RecordNr)
            ' A RecordNr that matches no row updates nothing, and no error is reported for that
            ' case.
            DA.DBNonQuery(DBName, strSQL, dicParamsUpdate)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

#End Region 'public methods

End Class

End Namespace
