' Maps rows of the Anrufliste table in the Tat database to Anrufliste entities and back, building
' its select, insert and update SQL from a shared property-to-column map. An optional
' PropertiesFilter limits which columns those statements and the parameter dictionaries use, and
' changing it clears the cached SQL so the next call rebuilds it. Every read goes through the
' private GetList, which puts the cached select (optionally with top n) in front of a where clause
' and hands each row to CreateEntityFromDataReader. Public methods report failures through a ByRef
' message string instead of throwing, and leave it empty on success. Insert reads back the
' RecordNr the database assigned by looking up a fresh GUID, and Delete removes linked
' Erinnerungen rows inside the same transaction scope as the row itself.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
    Public Class AnruflisteRepository

        ''' <summary>
        ''' Built once on first access and shared by every instance. Each key is an entity property
        ''' name and each value is the column name, and here every pair is identical. Keys double as
        ''' SQL parameter names and as the suffix of the select column aliases.
        ''' </summary>
        Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Dim _DA As DataAccess
        ''' <summary>
        ''' Property names (keys of DBColumnMapping) to restrict the generated SQL and parameters
        ''' to. When it is empty, all mapped columns are used.
        ''' </summary>
        Dim _PropertiesFilter As New ObservableCollection(Of String)
        ''' <summary>
        ''' Cached SQL text. An empty string means "not built yet", and the CollectionChanged
        ''' handler resets all three to empty whenever PropertiesFilter changes.
        ''' </summary>
        Dim _SQLInsertString As String = ""
        Dim _SQLSelectString As String = ""
        Dim _SQLUpdateString As String = ""

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' The map is filled lazily on first read. Callers get the live dictionary, so anything
        ''' added to it becomes part of the SQL that is generated afterwards.
        ''' </summary>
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

        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Tat"
            End Get
        End Property

        ''' <summary>
        ''' Adding or removing names raises CollectionChanged, which invalidates the cached insert,
        ''' select and update strings of this instance only.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim tmpBuilder As New Text.StringBuilder
                    Dim tmpDBColumnMapping As New Dictionary(Of String, String)
                    For Each tmpDBColumn As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Filter rule shared by all three SQL builders and by
                        ' CreateParamsDictFromEntity: an empty filter takes every mapped column,
                        ' otherwise only the listed keys. Keeping these four in step is what keeps
                        ' the placeholders and the parameter dictionary matching.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpDBColumn.Key) Then
                            tmpDBColumnMapping.Add(tmpDBColumn.Key, tmpDBColumn.Value)
                        End If
                    Next
                    ' RecordNr is never written, so the database supplies its value. Insert reads
                    ' it back afterwards. Removing a key that the filter already left out does
                    ' nothing.
                    tmpDBColumnMapping.Remove("RecordNr")
                    Dim tmpDBColumnList As List(Of String) = tmpDBColumnMapping.Values.ToList()
                    Dim tmpPropertyList As List(Of String) = tmpDBColumnMapping.Keys.ToList()
                    ' GetTableName resolves the physical table name from the logical database name
                    ' "Tat" and the table name "Anrufliste".
                    tmpBuilder.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' Column names go in square brackets. Joining with "], [" and wrapping the
                    ' result gives, for example, "([KundenNr], [Datum])".
                    tmpBuilder.Append(" ([" & String.Join("], [", tmpDBColumnList) & "])")
                    ' For example, "values (@KundenNr, @Datum)". Each placeholder must have a
                    ' matching key in the dictionary that CreateParamsDictFromEntity builds.
                    tmpBuilder.Append(" values (@" & String.Join(", @", tmpPropertyList) & ")")
                    _SQLInsertString = tmpBuilder.ToString()
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Caches only the column list and the from clause. The leading "select" or "select top n"
        ''' is added on every call, so one cached string serves both limited and unlimited reads.
        ''' </summary>
        Private ReadOnly Property SQLSelectString(Optional pintMaxCount As Integer = 0) As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim tmpBuilder As New Text.StringBuilder
                    Dim tmpDBColumnMapping As New Dictionary(Of String, String)
                    For Each tmpDBColumn As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpDBColumn.Key) Then
                            tmpDBColumnMapping.Add(tmpDBColumn.Key, tmpDBColumn.Value)
                        End If
                    Next
                    ' Each column gets the alias TableAlias plus the property name, for example
                    ' TatAnrufl.[KundenNr] as [TatAnruflKundenNr]. CreateEntityFromDataReader
                    ' searches the reader for exactly these alias names.
                    For Each tmpDBColumn As KeyValuePair(Of String, String) In tmpDBColumnMapping
                        tmpBuilder.Append(TableAlias & ".[" & tmpDBColumn.Value & "] as [" & TableAlias & tmpDBColumn.Key & "], ")
                    Next
                    ' Strips the trailing ", " left by the loop. This assumes at least one column
                    ' was appended, so the filter must be empty or name at least one mapped key.
                    tmpBuilder.Remove(tmpBuilder.Length - 2, 2)
                    tmpBuilder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = tmpBuilder.ToString()
                End If
                ' With a count of 1 the result is "select top 1 TatAnrufl.[...] ... from <table>
                ' as TatAnrufl". A count of zero or less means no row limit.
                If pintMaxCount > 0 Then
                    Return "select top " & pintMaxCount.ToString & " " & _SQLSelectString
                End If
                Return "select " & _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim tmpBuilder As New Text.StringBuilder
                    Dim tmpDBColumnMapping As New Dictionary(Of String, String)
                    For Each tmpDBColumn As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpDBColumn.Key) Then
                            tmpDBColumnMapping.Add(tmpDBColumn.Key, tmpDBColumn.Value)
                        End If
                    Next
                    ' RecordNr identifies the row in the where clause and is never assigned. For
                    ' the trailing-separator removal below to work, the filter must therefore
                    ' leave at least one other column.
                    tmpDBColumnMapping.Remove("RecordNr")
                    tmpBuilder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each tmpDBColumn As KeyValuePair(Of String, String) In tmpDBColumnMapping
                        tmpBuilder.Append("[" & tmpDBColumn.Value & "]=@" & tmpDBColumn.Key & ", ")
                    Next
                    ' Removes the final ", " after the last assignment.
                    tmpBuilder.Remove(tmpBuilder.Length - 2, 2)
                    _SQLUpdateString = tmpBuilder.ToString()
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Left(DBName, 6) is "Tat", because Left returns the whole string when it is shorter than
        ''' 6 characters, and Left(TableName, 6) is "Anrufl". The alias is therefore "TatAnrufl". It
        ''' is Shared so that the Shared reader callback can rebuild the same alias names.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Anrufliste"
            End Get
        End Property

        ' Private Methods
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' The filter determines which columns appear in all three statements, so every cache
            ' is reset together. The next access to each property rebuilds its string from the new
            ' filter.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ' Constructor
        Public Sub New(pDA As DataAccess)
            _DA = pDA
            ' Removing before adding keeps at most one subscription of this handler on the
            ' collection, so one change clears the caches once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ' Methods
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Anrufliste
            ' Collects the column names the reader actually returned. Columns left out by
            ' PropertiesFilter are not found below, and the matching properties keep the defaults
            ' of a new Anrufliste.
            Dim tmpColumns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim tmpColIndex As Integer
            Dim tmpEntity As New Anrufliste
            With tmpEntity
                ' Every lookup uses the alias form TableAlias plus property name, so this only
                ' works for readers produced by SQLSelectString. List.IndexOf compares names
                ' exactly, case included.
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "RecordNr")
                ' The DataAccess conversion helpers turn each raw reader value into the typed
                ' property. Each lookup is independent of the others, so the order of the columns
                ' in the select does not matter.
                If tmpColIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "KundenNr")
                If tmpColIndex >= 0 Then .KundenNr = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "KundenArt")
                If tmpColIndex >= 0 Then .KundenArt = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "Datum")
                If tmpColIndex >= 0 Then .Datum = DataAccess.CDate(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "ReparaturNr")
                If tmpColIndex >= 0 Then .ReparaturNr = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "ProjektNr")
                If tmpColIndex >= 0 Then .ProjektNr = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "BaustellenNr")
                If tmpColIndex >= 0 Then .BaustellenNr = DataAccess.CInt(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "AnsprechNr")
                If tmpColIndex >= 0 Then .AnsprechNr = DataAccess.CInt(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "Titel")
                If tmpColIndex >= 0 Then .Titel = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "Notiz")
                If tmpColIndex >= 0 Then .Notiz = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "Benutzer")
                If tmpColIndex >= 0 Then .Benutzer = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "TelNrBenutzer")
                If tmpColIndex >= 0 Then .TelNrBenutzer = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "BenutzerNummer")
                If tmpColIndex >= 0 Then .BenutzerNummer = DataAccess.CInt(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "KundenNameOrt")
                If tmpColIndex >= 0 Then .KundenNameOrt = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "BenutzerNrRueckruf")
                If tmpColIndex >= 0 Then .BenutzerNrRueckruf = DataAccess.CInt(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "DatumRueckruf")
                If tmpColIndex >= 0 Then .DatumRueckruf = DataAccess.CDate(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "TelefonNummer")
                If tmpColIndex >= 0 Then .TelefonNummer = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "Status")
                If tmpColIndex >= 0 Then .Status = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "CallGUID")
                If tmpColIndex >= 0 Then .CallGUID = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "AnrufID")
                If tmpColIndex >= 0 Then .AnrufID = DataAccess.CInt(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "AnruflisteGUID")
                If tmpColIndex >= 0 Then .AnruflisteGUID = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "ErstelltAm")
                If tmpColIndex >= 0 Then .ErstelltAm = DataAccess.CDate(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "BearbeitetAm")
                If tmpColIndex >= 0 Then .BearbeitetAm = DataAccess.CDate(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "ErstelltVon")
                If tmpColIndex >= 0 Then .ErstelltVon = DataAccess.CStr(pDataReader.Item(tmpColIndex))
                tmpColIndex = tmpColumns.IndexOf(TableAlias & "BearbeitetVon")
                If tmpColIndex >= 0 Then .BearbeitetVon = DataAccess.CStr(pDataReader.Item(tmpColIndex))
            End With
            Return tmpEntity
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As Anrufliste) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                ' Each entry is added only if the filter is empty or lists the key, mirroring the
                ' loop in the SQL builders.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNr") Then .Add("KundenNr", pEntity.KundenNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenArt") Then .Add("KundenArt", pEntity.KundenArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ReparaturNr") Then .Add("ReparaturNr", pEntity.ReparaturNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektNr") Then .Add("ProjektNr", pEntity.ProjektNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BaustellenNr") Then .Add("BaustellenNr", pEntity.BaustellenNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsprechNr") Then .Add("AnsprechNr", pEntity.AnsprechNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Titel") Then .Add("Titel", pEntity.Titel)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notiz") Then .Add("Notiz", pEntity.Notiz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Benutzer") Then .Add("Benutzer", pEntity.Benutzer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TelNrBenutzer") Then .Add("TelNrBenutzer", pEntity.TelNrBenutzer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNummer") Then .Add("BenutzerNummer", pEntity.BenutzerNummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundenNameOrt") Then .Add("KundenNameOrt", pEntity.KundenNameOrt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNrRueckruf") Then .Add("BenutzerNrRueckruf", pEntity.BenutzerNrRueckruf)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumRueckruf") Then .Add("DatumRueckruf", pEntity.DatumRueckruf)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TelefonNummer") Then .Add("TelefonNummer", pEntity.TelefonNummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Status") Then .Add("Status", pEntity.Status)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CallGUID") Then .Add("CallGUID", pEntity.CallGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnrufID") Then .Add("AnrufID", pEntity.AnrufID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnruflisteGUID") Then .Add("AnruflisteGUID", pEntity.AnruflisteGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltAm") Then .Add("ErstelltAm", pEntity.ErstelltAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then .Add("BearbeitetAm", pEntity.BearbeitetAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltVon") Then .Add("ErstelltVon", pEntity.ErstelltVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then .Add("BearbeitetVon", pEntity.BearbeitetVon)
            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' Deletes by RecordNr. The message is empty on success and holds the error text otherwise.
        ''' Nothing is thrown to the caller.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLSelect As String
                Dim tmpSQLDelete As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' Looks up the row's GUID first, because the dependent Erinnerungen rows are
                ' linked by AnruflisteGUID and not by RecordNr.
                tmpSQLSelect = "select AnruflisteGUID from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("RecordNr", pintRecordNr)
                Dim tmpAnruflisteGUID As String
                ' If no row has this RecordNr the GUID comes back empty. The Erinnerungen delete
                ' is then skipped, and the main delete simply affects no rows.
                tmpAnruflisteGUID = DataAccess.CStr(DA.DBScalar(DBName, tmpSQLSelect, tmpParams))
                ' Both deletes run inside one scope. Complete is reached only after both
                ' statements return, and an exception jumps straight to the catch without calling
                ' it.
                Using tmpTransactionScope As ITransactionScope = TransactionScopeFactory.CreateScope
                    If Not String.IsNullOrEmpty(tmpAnruflisteGUID) Then
                        ' The database name is given literally as "Tat", the same value DBName
                        ' returns.
                        tmpSQLDelete = "delete from " & DA.GetTableName("Tat", "Erinnerungen") & " where [AnruflisteGUID] = @AnruflisteGUID"
                        tmpParams.Clear()
                        tmpParams.Add("AnruflisteGUID", tmpAnruflisteGUID)
                        DA.DBNonQuery("Tat", tmpSQLDelete, tmpParams)
                    End If
                    ' The parameter dictionary is reused. Clearing it means only @RecordNr is sent
                    ' with this statement.
                    tmpSQLDelete = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                    tmpParams.Clear()
                    tmpParams.Add("RecordNr", pintRecordNr)
                    DA.DBNonQuery(DBName, tmpSQLDelete, tmpParams)
                    tmpTransactionScope.Complete()
                End Using
            Catch ex As Exception
                ' Any failure, including one from the scope, is turned into a message text. The
                ' catch does not inspect the exception type.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first row whose AnrufID and TelefonNummer both match, or Nothing when there
        ''' is none. Nothing is also returned on error, with the message set.
        ''' </summary>
        Public Function GetByAnrufIDAndTelNr(pAnrufID As Integer, pTelNr As String, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' A zero AnrufID also matches rows whose AnrufID is NULL. With pAnrufID = 0 the
                ' clause becomes "where (TatAnrufl.[AnrufID] = @AnrufID or TatAnrufl.[AnrufID] is
                ' null)".
                tmpSQLAdd = "where (" & TableAlias & ".[AnrufID] = @AnrufID" & If(pAnrufID = 0, " or " & TableAlias & ".[AnrufID] is null)", ")")
                ' Same pattern for the phone number: an empty or Nothing pTelNr also matches NULL
                ' values in the column.
                tmpSQLAdd &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("AnrufID", pAnrufID)
                tmpParams.Add("TelefonNummer", pTelNr)
                ' The limit of 1 makes this a "select top 1". With no order by, the database
                ' decides which row comes first when several match.
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                ' When GetList fails it returns an empty list and sets the message, so this check
                ' also covers the error case.
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Single-row lookup by AnruflisteGUID. Insert relies on it, through a second repository,
        ''' to read back the new RecordNr.
        ''' </summary>
        Public Function GetByAnruflisteGUID(pstrAnruflisteGUID As String, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' An empty or Nothing GUID widens the match to rows whose AnruflisteGUID is NULL.
                tmpSQLAdd = "where (" & TableAlias & ".[AnruflisteGUID] = @AnruflisteGUID" & If(String.IsNullOrEmpty(pstrAnruflisteGUID), " or " & TableAlias & ".[AnruflisteGUID] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("AnruflisteGUID", pstrAnruflisteGUID)
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Liest einen Eintrag anhand des CallGUID aus.
        ''' </summary>
        ''' <param name="pCallGUID">Die CallGUID, die ermittelt werden soll</param>
        ''' <param name="prefstrErrMsg">Ein Text, der im Fehlerfall zurückgegeben wird.</param>
        ''' <returns>Entspricht der Datensatz der Anweisung, dann wird ein Entity von Typ Anrufliste, andernfalls NULL zurückgegeben.</returns>
        Public Function GetByCallGUID(pCallGUID As String, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' An empty or Nothing pCallGUID also matches rows with a NULL CallGUID, and only
                ' the first matching row is returned.
                tmpSQLAdd = "where (" & TableAlias & ".[CallGUID] = @CallGUID" & If(String.IsNullOrEmpty(pCallGUID), " or " & TableAlias & ".[CallGUID] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("CallGUID", pCallGUID)
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Matches the exact stored Datum value, including its time part, and returns the first
        ''' such row.
        ''' </summary>
        Public Function GetByDatum(pdatDatum As Date?, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' When pdatDatum has no value, the clause also accepts rows whose Datum is NULL.
                tmpSQLAdd = "where (" & TableAlias & ".[Datum] = @Datum" & If(IsNothing(pdatDatum), " or " & TableAlias & ".[Datum] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("Datum", pdatDatum)
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Combines the exact Datum match and the phone number match with AND. Either argument,
        ''' when empty, also admits NULL values in its column.
        ''' </summary>
        Public Function GetByDatumTelNr(pdatDatum As Date?, pTelNr As String, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' As in GetByDatum, an empty date also matches a NULL Datum. The phone condition
                ' below is appended to the same where clause.
                tmpSQLAdd = "where (" & TableAlias & ".[Datum] = @Datum" & If(IsNothing(pdatDatum), " or " & TableAlias & ".[Datum] is null)", ")")
                tmpSQLAdd &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("Datum", pdatDatum)
                tmpParams.Add("TelefonNummer", pTelNr)
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Lookup by RecordNr. There is no NULL widening here, because the argument is a plain
        ''' Integer.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                tmpSQLAdd = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("RecordNr", pintRecordNr)
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Returns the first row matching both Status and TelefonNummer. An empty argument in
        ''' either position also matches NULL in that column.
        ''' </summary>
        Public Function GetByTelNrAndStatus(pStatus As String, pTelNr As String, ByRef prefstrErrMsg As String) As Anrufliste
            Dim tmpEntity As Anrufliste = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                tmpSQLAdd = "where (" & TableAlias & ".[Status] = @Status" & If(String.IsNullOrEmpty(pStatus), " or " & TableAlias & ".[Status] is null)", ")")
                tmpSQLAdd &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("Status", pStatus)
                tmpParams.Add("TelefonNummer", pTelNr)
                Dim tmpList As List(Of Anrufliste) = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 1)
                If tmpList.Count > 0 Then
                    tmpEntity = tmpList.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpEntity
        End Function

        ''' <summary>
        ''' Same conditions as GetByTelNrStatusAnrufID's single-row siblings, but it returns every
        ''' match. The result stays Nothing only if an exception happens before GetList returns.
        ''' </summary>
        Public Function GetByTelNrStatusAnrufID(pStatus As String, pTelNr As String, pAnrufID As Integer, ByRef prefstrErrMsg As String) As List(Of Anrufliste)
            Dim tmpListe As List(Of Anrufliste) = Nothing
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                tmpSQLAdd = "where (" & TableAlias & ".[Status] = @Status" & If(String.IsNullOrEmpty(pStatus), " or " & TableAlias & ".[Status] is null)", ")")
                tmpSQLAdd &= " AND (" & TableAlias & ".[TelefonNummer] = @TelefonNummer" & If(String.IsNullOrEmpty(pTelNr), " or " & TableAlias & ".[Telefonnummer] is null)", ")")
                ' A zero pAnrufID also admits rows whose AnrufID is NULL, as in
                ' GetByAnrufIDAndTelNr.
                tmpSQLAdd &= " AND (" & TableAlias & ".[AnrufID] = @AnrufID" & If(pAnrufID = 0, " or " & TableAlias & ".[AnrufID] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("Status", pStatus)
                tmpParams.Add("TelefonNummer", pTelNr)
                tmpParams.Add("AnrufID", pAnrufID)
                ' A max count of 0 leaves out "top", so all matching rows are returned. On a
                ' database error the list is empty and the message is set.
                tmpListe = GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, 0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return tmpListe
        End Function

        ''' <summary>
        ''' Central read path. pstrAddSQL is appended after the from clause and may contain where
        ''' and order by parts. The parameter names in it must match the keys of pdicParams.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String, pintMaxCount As Integer) As List(Of Anrufliste)
            prefstrErrMsg = ""
            Try
                Dim tmpList As List(Of Anrufliste)
                Dim tmpSQLString As String
                ' A single space separates the cached from clause from the extra SQL. With an
                ' empty extra SQL this reads the whole table.
                tmpSQLString = SQLSelectString(pintMaxCount) & " " & pstrAddSQL
                ' DataAccess calls CreateEntityFromDataReader for each row. OfType then keeps only
                ' the Anrufliste results of the untyped sequence.
                tmpList = DA.DBSelect(DBName, tmpSQLString, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Anrufliste)().ToList()
                Return tmpList
            Catch ex As Exception
                ' Errors never propagate from here. The caller gets an empty list and checks the
                ' message.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Anrufliste)
            End Try
        End Function

        ''' <summary>
        ''' Reads all rows, or the first pintMaxCount rows when it is positive. No filter and no
        ''' order are applied.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Anrufliste)
            ' Passes Nothing as the parameter dictionary, because the SQL contains no
            ' placeholders.
            Return GetList("", Nothing, prefstrErrMsg, pintMaxCount)
        End Function

        ''' <summary>
        ''' Lists a user's calls, newest first. pstrStatus chooses a status subset, and the two
        ''' flags narrow the subset further as described at each case.
        ''' </summary>
        Public Function GetListByBenutzerNummer(pintBenutzerNummer As Integer, pbolEntgangeneNichtAnzeigen As Boolean, pbolTelefonNotizenNichtAnzeigen As Boolean, pstrStatus As String, ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Anrufliste)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)

                ' A zero BenutzerNummer also matches rows whose BenutzerNummer is NULL.
                tmpSQLAdd = "where (" & TableAlias & ".[BenutzerNummer] = @BenutzerNummer" & If(pintBenutzerNummer = 0, " or " & TableAlias & ".[BenutzerNummer] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("BenutzerNummer", pintBenutzerNummer)
                ' Only "Alle", "Eingehend" and "Ausgehend" add a status condition. Any other
                ' value, including Nothing, leaves status unfiltered.
                Select Case pstrStatus
                    Case "Alle"
                        ' With "Alle", each flag removes one status value. SQL's "<>" is not true
                        ' for NULL, so these conditions also drop rows whose Status is NULL.
                        If pbolEntgangeneNichtAnzeigen Then
                            tmpSQLAdd &= " and " & TableAlias & ".[Status] <> @Eingehend"
                            tmpParams.Add("Eingehend", "Eingehend")
                        End If
                        If pbolTelefonNotizenNichtAnzeigen Then
                            tmpSQLAdd &= " and " & TableAlias & ".[Status] <> @Archiv"
                            tmpParams.Add("Archiv", "Archiv")
                        End If
                    ' The "Eingehend" view covers two stored values, "Eingehend" and "Eingehend
                    ' Angenommen".
                    Case "Eingehend"
                        ' With the flag set, only "Eingehend Angenommen" rows remain. The
                        ' parameter keeps the name @Eingehend but carries that other value.
                        If pbolEntgangeneNichtAnzeigen Then
                            tmpSQLAdd &= " and " & TableAlias & ".[Status] = @Eingehend"
                            tmpParams.Add("Eingehend", "Eingehend Angenommen")
                        Else
                            ' Without the flag, both incoming values are accepted through two
                            ' parameters combined with OR in parentheses.
                            tmpSQLAdd &= " and (" & TableAlias & ".[Status] = @Eingehend or " & TableAlias & ".[Status] = @EingehendAngenommen)"
                            tmpParams.Add("Eingehend", "Eingehend")
                            tmpParams.Add("EingehendAngenommen", "Eingehend Angenommen")
                        End If
                    ' The "Ausgehend" view ignores both flags.
                    Case "Ausgehend"
                        tmpSQLAdd &= " and " & TableAlias & ".[Status] = @Ausgehend"
                        tmpParams.Add("Ausgehend", "Ausgehend")
                End Select
                ' This is appended after all conditions, because GetList places the whole string
                ' at the end of the statement. Combined with a positive pintMaxCount this yields
                ' the newest n rows.
                tmpSQLAdd &= " order by datum desc"
                Return GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, pintMaxCount)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Anrufliste)
            End Try
        End Function

        ''' <summary>
        ''' Lists calls for a customer number and customer type pair. Either argument, when empty,
        ''' also matches NULL in its column.
        ''' </summary>
        Public Function GetListByKundenNr(pstrKundenNr As String, pstrKundenArt As String, ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Anrufliste)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                ' The two conditions are joined with "and", so a row must satisfy both, each with
                ' its own NULL widening.
                tmpSQLAdd = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
                tmpSQLAdd &= " and (" & TableAlias & ".[KundenArt] = @KundenArt" & If(String.IsNullOrEmpty(pstrKundenArt), " or " & TableAlias & ".[KundenArt] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("KundenNr", pstrKundenNr)
                tmpParams.Add("KundenArt", pstrKundenArt)
                Return GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, pintMaxCount)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Anrufliste)
            End Try
        End Function

        ''' <summary>
        ''' Same customer filter as GetListByKundenNr, optionally limited to a range of whole days.
        ''' Either end of the range can be left open by passing Nothing.
        ''' </summary>
        Public Function GetListByKundenNrDatum(pstrKundenNr As String, pstrKundenArt As String, pdatDatumVon As Date?, pdatDatumBis As Date?, ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Anrufliste)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                tmpParams = New Dictionary(Of String, Object)
                tmpSQLAdd = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
                tmpParams.Add("KundenNr", pstrKundenNr)
                tmpSQLAdd &= " and (" & TableAlias & ".[KundenArt] = @KundenArt" & If(String.IsNullOrEmpty(pstrKundenArt), " or " & TableAlias & ".[KundenArt] is null)", ")")
                tmpParams.Add("KundenArt", pstrKundenArt)
                ' The lower bound is the start of that day, because .Date drops the time. A value
                ' of day D at 14:30 becomes "Datum >= D 00:00".
                If pdatDatumVon IsNot Nothing Then
                    tmpSQLAdd &= " and (" & TableAlias & ".[Datum] >= @DatumVon)"
                    tmpParams.Add("DatumVon", pdatDatumVon.Value.Date)
                End If
                ' The upper bound includes the whole end day. Day E at 09:00 becomes "Datum < (E +
                ' 1) 00:00", so entries late on day E still match.
                If pdatDatumBis IsNot Nothing Then
                    tmpSQLAdd &= " and (" & TableAlias & ".[Datum] < @DatumBis)"
                    tmpParams.Add("DatumBis", pdatDatumBis.Value.Date.AddDays(1))
                End If
                Return GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, pintMaxCount)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Anrufliste)
            End Try
        End Function

        ''' <summary>
        ''' Lists calls by project number. An empty or Nothing argument also matches rows with a
        ''' NULL ProjektNr.
        ''' </summary>
        Public Function GetListByProjektNr(pstrProjektNr As String, ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Anrufliste)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                tmpSQLAdd = "where (" & TableAlias & ".[ProjektNr] = @ProjektNr" & If(String.IsNullOrEmpty(pstrProjektNr), " or " & TableAlias & ".[ProjektNr] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("ProjektNr", pstrProjektNr)
                Return GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, pintMaxCount)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Anrufliste)
            End Try
        End Function

        ''' <summary>
        ''' Lists calls by repair number, with the same NULL widening for an empty argument.
        ''' </summary>
        Public Function GetListByReparaturNr(pstrReparaturNr As String, ByRef prefstrErrMsg As String, Optional pintMaxCount As Integer = 0) As List(Of Anrufliste)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLAdd As String
                Dim tmpParams As Dictionary(Of String, Object)
                tmpSQLAdd = "where (" & TableAlias & ".[ReparaturNr] = @ReparaturNr" & If(String.IsNullOrEmpty(pstrReparaturNr), " or " & TableAlias & ".[ReparaturNr] is null)", ")")
                tmpParams = New Dictionary(Of String, Object)
                tmpParams.Add("ReparaturNr", pstrReparaturNr)
                Return GetList(tmpSQLAdd, tmpParams, prefstrErrMsg, pintMaxCount)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Anrufliste)
            End Try
        End Function

        ''' <summary>
        ''' Writes a new row and fills pEntity's AnruflisteGUID, ErstelltAm, ErstelltVon and, when
        ''' found, RecordNr. The message is empty on success.
        ''' </summary>
        Public Sub Insert(pEntity As Anrufliste, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLString As String
                Dim dicParams As Dictionary(Of String, Object)
                ' A fresh GUID is set before the parameters are built, so it is written with the
                ' row and can serve as the key for reading back RecordNr. This requires the filter
                ' to include AnruflisteGUID, or be empty.
                pEntity.AnruflisteGUID = Guid.NewGuid.ToString
                pEntity.ErstelltAm = Date.Now
                pEntity.ErstelltVon = Environment.MachineName & "\" & Environment.UserName
                tmpSQLString = SQLInsertString
                dicParams = CreateParamsDictFromEntity(pEntity)
                ' The insert statement has no @RecordNr placeholder, so this entry is dropped to
                ' keep the parameters equal to the placeholders.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, tmpSQLString, dicParams)

                ' A separate repository is used so that its one-column filter does not change this
                ' instance's filter or clear its cached SQL.
                Dim tmpRepo As New AnruflisteRepository(DA)
                ' With only RecordNr in its filter, the lookup selects just TatAnrufl.[RecordNr].
                ' The where clause on AnruflisteGUID does not depend on the selected columns.
                tmpRepo.PropertiesFilter.Add("RecordNr")
                Dim tmpAnrufliste As Anrufliste
                tmpAnrufliste = tmpRepo.GetByAnruflisteGUID(pEntity.AnruflisteGUID, prefstrErrMsg)
                ' At this point the row is already inserted. A non-empty message here means only
                ' that RecordNr could not be read back.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                ' When no row is found, pEntity.RecordNr keeps whatever value it had before.
                If Not IsNothing(tmpAnrufliste) Then
                    pEntity.RecordNr = tmpAnrufliste.RecordNr
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the filtered columns of pEntity to the row identified by pEntity.RecordNr, and
        ''' stamps BearbeitetAm and BearbeitetVon first.
        ''' </summary>
        Public Sub Update(pEntity As Anrufliste, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim tmpSQLString As String
                Dim dicParams As Dictionary(Of String, Object)
                ' The edit stamps are set before the parameters are built, so they reach the
                ' database whenever the filter includes them.
                pEntity.BearbeitetAm = Date.Now
                pEntity.BearbeitetVon = Environment.MachineName & "\" & Environment.UserName
                tmpSQLString = SQLUpdateString
                ' The where clause is added to a local copy, so the cached SQLUpdateString stays
                ' without a condition.
                tmpSQLString &= " where [RecordNr] = @RecordNr"
                dicParams = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed here and added again below from pEntity. The where parameter
                ' is therefore always present, even when PropertiesFilter leaves RecordNr out.
                dicParams.Remove("RecordNr")
                Dim dicNewParams = New Dictionary(Of String, Object)
                ' Copies the remaining entries into a new dictionary, and RecordNr is added last.
                ' The statement is then sent with one value for each set placeholder plus
                ' @RecordNr.
                dicParams.ToList().ForEach(Sub(kvp) dicNewParams.Add(kvp.Key, kvp.Value))
                dicNewParams.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, tmpSQLString, dicNewParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
