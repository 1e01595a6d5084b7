' Builds and runs the SQL for reading, inserting, updating and deleting rows of the Konfiguration
' table, and maps result rows to InfoDBKonfig objects. The insert, select and update statements
' are generated lazily from DBColumnMapping, limited by PropertiesFilter, and cached in private
' fields. The cache is cleared whenever the filter changes, through the CollectionChanged
' subscription made in the constructor. Every read goes through the private GetList, which appends
' a where clause to the cached select and hands CreateEntityFromDataReader to DA.DBSelect as the
' row mapper. Parameter dictionaries from CreateParamsDictFromEntity use the same filter, so their
' keys line up with the @placeholders in the cached statements. Exceptions from the database work
' are caught and returned as text in a ByRef message string.
Imports System.Collections.Specialized
Imports System.Data
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Namespace Common.VB.Data.Repositories
Partial Public Class InfoDBKonfigRepository

#Region "Private Fields"

    ''' <summary>
    ''' Filtert die retournierten Properties.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

    ''' <summary>
    ''' Cached statements; an empty string means not yet built, so each getter below rebuilds on
    ''' first use and again after the filter handler resets them.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""

#End Region


#Region "Public Properties"

    ''' <summary>
    ''' Names of entity properties to include in generated SQL and parameter sets; an empty
    ''' collection means all mapped columns. Any change to it invalidates the cached statements
    ''' through the constructor's CollectionChanged handler.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property

    ''' <summary>
    ''' Prefix used both as the table alias in selects and in every result column alias. Left takes
    ''' up to six characters from each name, so the TableName part always contributes "Konfig".
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Konfiguration"
        End Get
    End Property

#End Region


#Region "SQL-Strings"

    ''' <summary>
    ''' Lazily builds the parameterised insert. Column names come from the mapping values and
    ''' placeholder names from its keys, filtered the same way as in CreateParamsDictFromEntity so
    ''' every placeholder gets a parameter.
    ''' </summary>
    Private ReadOnly Property SQLInsertString As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim lsbSQL As New Text.StringBuilder
                Dim ldicColumns As New Dictionary(Of String, String)
                For Each kvp In DBColumnMapping
                    ' An empty filter lets every mapping entry through; otherwise only entries
                    ' whose key is listed in the filter are kept.
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        ldicColumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is never written by an insert, and Insert drops its parameter to match;
                ' if the filter already excluded it, Remove simply does nothing.
                ldicColumns.Remove("RecordNr")
                Dim lstColumns = ldicColumns.Values.ToList
                Dim lstParams = ldicColumns.Keys.ToList
                lsbSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                lsbSQL.Append(" ([" & String.Join("], [", lstColumns) & "])")
                ' Example: entries Bereich→Bereich and Datenfeld→Datenfeld give "insert into
                ' <table> ([Bereich], [Datenfeld]) values (@Bereich, @Datenfeld)". Columns and
                ' placeholders stay paired because both lists come from the same dictionary.
                lsbSQL.Append(" values (@" & String.Join(", @", lstParams) & ")")
                _SQLInsertString = lsbSQL.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the select list without a where clause; GetList appends the condition on every
    ''' call.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim lsbSQL As New Text.StringBuilder
                Dim ldicColumns As New Dictionary(Of String, String)
                For Each kvp In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        ldicColumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                lsbSQL.Append("select ")
                For Each kvp In ldicColumns
                    ' Each column is aliased as TableAlias plus the mapping key, e.g. key RecordNr
                    ' becomes [<alias>RecordNr], which is exactly the name
                    ' CreateEntityFromDataReader looks up.
                    lsbSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                Next
                ' Drops the trailing ", " after the last column; this assumes at least one mapping
                ' entry passed the filter.
                lsbSQL.Remove(lsbSQL.Length - 2, 2)
                lsbSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = lsbSQL.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim lsbSQL As New Text.StringBuilder
                Dim ldicColumns As New Dictionary(Of String, String)
                For Each kvp In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        ldicColumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is the row key and is never set by an update; Update re-adds it only as
                ' the where parameter.
                ldicColumns.Remove("RecordNr")
                lsbSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvp In ldicColumns
                    lsbSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                ' Cuts the trailing ", "; like the select, this relies on at least one
                ' non-RecordNr column passing the filter.
                lsbSQL.Remove(lsbSQL.Length - 2, 2)
                _SQLUpdateString = lsbSQL.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

#End Region


    Public Sub New(pDA As DataAccess)

        _DA = pDA

        ' Falls Eigenschaften ans Repo übergeben werden
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        ' RemoveHandler has nothing to remove on a new instance. The pair leaves exactly one
        ' subscription, so each filter change resets the caches once.
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

    End Sub

    ''' <summary>
    ''' Any add, remove or clear on PropertiesFilter makes all three cached statements stale,
    ''' because each one depends on the filtered column set.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

#Region "CRUD-Operationen"
    ''' <summary>
    ''' Maps the current reader row to a new entity. It is Shared so it can be passed to DA.DBSelect
    ''' as a delegate. Each property is looked up by TableAlias plus the property name, matching the
    ''' aliases built in SQLSelectString, so a property is filled only when a mapping key equals its
    ''' name.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As InfoDBKonfig

        ' anhand der Spaltenamen von pDataReader entscheiden, welche Felder gelesen werden können
        Dim lstFieldNames = (From intIndex In Enumerable.Range(0, pDataReader.FieldCount)
                    Select pDataReader.GetName(intIndex)).ToList
        Dim intIndexOfColumn As Integer
        Dim lEntity As New InfoDBKonfig
        With lEntity
            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.RecordNr))
            ' IndexOf returns -1 when a column was filtered out of the select, leaving the
            ' property as constructed. This lets the same mapper serve both full and partial
            ' selects.
            If intIndexOfColumn >= 0 Then .RecordNr = DataAccess.CInt(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Datenfeld))
            If intIndexOfColumn >= 0 Then .Datenfeld = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Druckfeld))
            If intIndexOfColumn >= 0 Then .Druckfeld = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Datentyp))
            If intIndexOfColumn >= 0 Then .Datentyp = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Auswahlfelder))
            If intIndexOfColumn >= 0 Then .Auswahlfelder = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Pflichtfeld))
            If intIndexOfColumn >= 0 Then .Pflichtfeld = DataAccess.CBool(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Kopfzeilenfeld))
            If intIndexOfColumn >= 0 Then .Kopfzeilenfeld = DataAccess.CBool(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.ReihenfolgeNr))
            If intIndexOfColumn >= 0 Then .ReihenfolgeNr = DataAccess.CInt(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.TextzeilenAnzahl))
            If intIndexOfColumn >= 0 Then .TextzeilenAnzahl = DataAccess.CInt(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.GeändertWer))
            If intIndexOfColumn >= 0 Then .GeändertWer = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.GeändertWann))
            If intIndexOfColumn >= 0 Then .GeändertWann = DataAccess.CDate(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Bereich))
            If intIndexOfColumn >= 0 Then .Bereich = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.Gelöscht))
            If intIndexOfColumn >= 0 Then .Gelöscht = DataAccess.CBool(pDataReader.Item(intIndexOfColumn))

            intIndexOfColumn = lstFieldNames.IndexOf(TableAlias & NameOf(.KonfigurationGUID))
            If intIndexOfColumn >= 0 Then .KonfigurationGUID = DataAccess.CStr(pDataReader.Item(intIndexOfColumn))

        End With

        Return lEntity

    End Function

    ''' <summary>
    ''' Liefert einen Dictionary aus DB-Column (Key) und Wert des Entities (Value)
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As InfoDBKonfig) As Dictionary(Of String, Object)
        ' Keys are property names, which are the same names used as @placeholders in the generated
        ' statements. The filter test mirrors the SQL builders so that parameters and placeholders
        ' match. RecordNr is included here; Insert and Update remove it themselves.
        Dim lDictParams As New Dictionary(Of String, Object)

        With lDictParams

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.RecordNr)) Then .Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Bereich)) Then .Add(NameOf(pEntity.Bereich), pEntity.Bereich)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Datenfeld)) Then .Add(NameOf(pEntity.Datenfeld), pEntity.Datenfeld)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Druckfeld)) Then .Add(NameOf(pEntity.Druckfeld), pEntity.Druckfeld)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Datentyp)) Then .Add(NameOf(pEntity.Datentyp), pEntity.Datentyp)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Auswahlfelder)) Then .Add(NameOf(pEntity.Auswahlfelder), pEntity.Auswahlfelder)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Pflichtfeld)) Then .Add(NameOf(pEntity.Pflichtfeld), pEntity.Pflichtfeld)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Kopfzeilenfeld)) Then .Add(NameOf(pEntity.Kopfzeilenfeld), pEntity.Kopfzeilenfeld)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.ReihenfolgeNr)) Then .Add(NameOf(pEntity.ReihenfolgeNr), pEntity.ReihenfolgeNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.TextzeilenAnzahl)) Then .Add(NameOf(pEntity.TextzeilenAnzahl), pEntity.TextzeilenAnzahl)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.GeändertWer)) Then .Add(NameOf(pEntity.GeändertWer), pEntity.GeändertWer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.GeändertWann)) Then .Add(NameOf(pEntity.GeändertWann), pEntity.GeändertWann)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.Gelöscht)) Then .Add(NameOf(pEntity.Gelöscht), pEntity.Gelöscht)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(pEntity.KonfigurationGUID)) Then .Add(NameOf(pEntity.KonfigurationGUID), pEntity.KonfigurationGUID)
        End With
        Return lDictParams

    End Function

    ''' <summary>
    ''' Eine Eingabekonfiguration löschen
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Both deletes run inside one scope. ts.Complete is reached only after both succeed,
            ' so any early Exit Sub or exception leaves the Using block without completing the
            ' scope.
            Using ts = Common.VB.Classes.Transactions.TransactionScopeFactory.CreateScope
                ' InfoDBKonfig lesen und gemäß der Konfigurations-GUID die dazu gehörigen Eingabewerte löschen
                Dim lInfoDBKonfig = GetByRecordNr(pintRecordNr, prefstrErrMsg)
                ' The row is read first because its KonfigurationGUID is still needed after the
                ' row itself has been deleted.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

                Dim lstrSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim lDictParams As New Dictionary(Of String, Object)
                lDictParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, lstrSQL, lDictParams)

                ' zugehörige Eingabewerte löschen
                Dim lrepInfoDBEingabeWerte = New InfoDBEingabeWertRepository(DA)
                ' Dependent values are found by the GUID, not by RecordNr. A failure here exits
                ' before ts.Complete, so the scope is not completed for the configuration delete
                ' either.
                lrepInfoDBEingabeWerte.DeleteByKonfigurationGUID(lInfoDBKonfig.KonfigurationGUID, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub

                ts.Complete()
            End Using
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Eine Eingabekonfiguration nach Bereich + Datenfeld + Kopfzeilenfeld lesen
    ''' </summary>
    Public Function GetByBereichDatenfeldKopfzeilenfeldGelöscht(pstrBereich As String, pstrDatenfeld As String, pbolKopfzeilenfeld As Boolean, pbolGelöscht As Boolean, ByRef prefstrErrMsg As String) As InfoDBKonfig
        prefstrErrMsg = ""
        Try
            ' Each condition is wrapped in parentheses, and an empty or False argument widens it
            ' to also match NULL. For example, pstrBereich "" gives "(<alias>.[Bereich] = @Bereich
            ' or <alias>.[Bereich] is null)".
            Dim lstrWhere = "where (" & TableAlias & ".[Bereich] = @Bereich" & If(String.IsNullOrEmpty(pstrBereich), " or " &
                                                                      TableAlias & ".[Bereich] is null)", ")")
            lstrWhere &= " and (" & TableAlias & ".[Datenfeld] = @Datenfeld" & If(String.IsNullOrEmpty(pstrDatenfeld), " or " &
                                                                      TableAlias & ".[Datenfeld] is null)", ")")
            ' Kopfzeilenfeld and Gelöscht follow the same rule: False also matches NULL, while
            ' True matches only stored true values.
            lstrWhere &= " and (" & TableAlias & ".[Kopfzeilenfeld] = @Kopfzeilenfeld" & If(pbolKopfzeilenfeld = False, " or " &
                                                                      TableAlias & ".[Kopfzeilenfeld] is null)", ")")
            lstrWhere &= " and (" & TableAlias & ".[Gelöscht] = @Gelöscht" & If(pbolGelöscht = False, " or " &
                                                                      TableAlias & ".[Gelöscht] is null)", ")")

            ' All four parameters are always supplied, because every condition references its
            ' placeholder.
            Dim lDictParams As New Dictionary(Of String, Object)
            lDictParams.Add("Bereich", pstrBereich)
            lDictParams.Add("Datenfeld", pstrDatenfeld)
            lDictParams.Add("Kopfzeilenfeld", pbolKopfzeilenfeld)
            lDictParams.Add("Gelöscht", pbolGelöscht)

            Dim lstEntities = GetList(lstrWhere, lDictParams, prefstrErrMsg)
            ' Only the first match is returned. No match, or a query error whose message GetList
            ' has already set, yields Nothing.
            Return If(lstEntities.Count > 0, lstEntities(0), Nothing)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Eine Eingabekonfiguration nach Konfigurations-GUID lesen
    ''' </summary>
    Public Function GetByKonfigurationGUID(pstrKonfigurationGUID As String, ByRef prefstrErrMsg As String) As InfoDBKonfig
        ' Assigning the function name sets the return value up front, so a missing row or an
        ' exception returns Nothing.
        GetByKonfigurationGUID = Nothing
        prefstrErrMsg = ""
        Try
            Dim lstrWhere = "where " & TableAlias & ".[KonfigurationGUID] = @KonfigurationGUID"
            Dim lDictParams As New Dictionary(Of String, Object)
            lDictParams.Add("KonfigurationGUID", pstrKonfigurationGUID)
            Dim lstEntities = GetList(lstrWhere, lDictParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                GetByKonfigurationGUID = lstEntities(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Eine Eingabekonfiguration nach RecordNr lesen
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As InfoDBKonfig
        ' Follows the same pattern as GetByKonfigurationGUID: Nothing when no row has this
        ' RecordNr or when the query fails.
        GetByRecordNr = Nothing
        prefstrErrMsg = ""
        Try
            Dim lstrWhere = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim lDictParams As New Dictionary(Of String, Object)
            lDictParams.Add("RecordNr", pintRecordNr)
            Dim lstEntities = GetList(lstrWhere, lDictParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                GetByRecordNr = lstEntities(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' The single path for all reads: appends pstrAddSQL, a where clause that refers to TableAlias,
    ''' to the cached select and executes it.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of InfoDBKonfig)
        ' Initialised to an empty list, so a failure returns an empty list together with the
        ' message rather than Nothing.
        GetList = New List(Of InfoDBKonfig)
        prefstrErrMsg = ""
        Try
            Dim lstrSQL = SQLSelectString & " " & pstrAddSQL
            ' CreateEntityFromDataReader maps each row; OfType then keeps only the InfoDBKonfig
            ' items of the returned sequence.
            Dim lobjResult = DA.DBSelect(DBName, lstrSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing)
            GetList = lobjResult.OfType(Of InfoDBKonfig).ToList
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' Each argument is an optional filter: an empty Bereich or a Nothing flag adds no condition,
    ''' so passing all of them empty returns every row.
    ''' </summary>
    Public Function GetList(pstrBereich As String, pbolPflichtfeld As Boolean?, pbolKopfzeilenfeld As Boolean?, pbolGelöscht As Boolean?, ByRef prefstrErrMsg As String) As List(Of InfoDBKonfig)
        Dim lDictParams As New Dictionary(Of String, Object)
        ' "1=1" lets every optional condition begin with " and ", whichever of them are present.
        Dim lstrWhere = "where 1=1"
        If Not String.IsNullOrEmpty(pstrBereich) Then
            lstrWhere &= " and " & TableAlias & ".[Bereich] = @Bereich"
            lDictParams.Add("Bereich", pstrBereich)
        End If
        If pbolPflichtfeld.HasValue Then
            ' Example: pbolPflichtfeld False adds "and (<alias>.[Pflichtfeld] = @Pflichtfeld or
            ' <alias>.[Pflichtfeld] is null)", while True adds only the equality.
            lstrWhere &= " and (" & TableAlias & ".[Pflichtfeld] = @Pflichtfeld" & If(pbolPflichtfeld = False, " or " &
                                                                        TableAlias & ".[Pflichtfeld] is null)", ")")
            lDictParams.Add("Pflichtfeld", pbolPflichtfeld)
        End If
        If pbolKopfzeilenfeld.HasValue Then
            lstrWhere &= " and (" & TableAlias & ".[Kopfzeilenfeld] = @Kopfzeilenfeld" & If(pbolKopfzeilenfeld = False, " or " &
                                                                        TableAlias & ".[Kopfzeilenfeld] is null)", ")")
            lDictParams.Add("Kopfzeilenfeld", pbolKopfzeilenfeld)
        End If
        If pbolGelöscht.HasValue Then
            lstrWhere &= " and (" & TableAlias & ".[Gelöscht] = @Gelöscht" & If(pbolGelöscht = False, " or " &
                                                                        TableAlias & ".[Gelöscht] is null)", ")")
            lDictParams.Add("Gelöscht", pbolGelöscht)
        End If

        Return GetList(lstrWhere, lDictParams, prefstrErrMsg)

    End Function

    ''' <summary>
    ''' Gibt eine Liste der Default-Konfigurationen für den übergebenen Bereich zurück.
    ''' </summary>
    ''' <param name="pstrBereich">String "Eingangsfrachtbrief"</param>
    ''' <param name="pbolKopfzeilenfeld">Nullable Boolean (True/False)</param>
    ''' <param name="prefstrErrMsg">String?</param>
    ''' <returns>Liste der passenden Default Konfigurationen</returns>
    Public Function GetListDefaultKonfigurationen(pstrBereich As String, pbolKopfzeilenfeld? As Boolean, ByRef prefstrErrMsg As String) As List(Of InfoDBKonfig)
        prefstrErrMsg = ""
        Try
            ' Aktuelle Suchbedingungen nutzen um bestehende (ggf. angepasste Konfigurationen passend ins Ergebnis zu integrieren)
            Dim lrepInfoDBKonfig = New InfoDBKonfigRepository(DA)

            ' Es ist wichtig, dass wir das RecordNr-Property im Ergebnis mitführen!
            ' Im GUI wird das Flag IstNeu über RecordNr=0 enthalten
            lrepInfoDBKonfig.PropertiesFilter.Add(NameOf(InfoDBKonfig.RecordNr))
            ' A separate repository instance is used so that this instance's filter and cached SQL
            ' stay untouched. Its filter limits the select to RecordNr and KonfigurationGUID, the
            ' only values needed for the matching below.
            lrepInfoDBKonfig.PropertiesFilter.Add(NameOf(InfoDBKonfig.KonfigurationGUID))
            ' Pflichtfeld and Gelöscht are passed as Nothing, so stored rows are matched
            ' regardless of those flags.
            Dim lstInfoDBKonfig = lrepInfoDBKonfig.GetList(pstrBereich, Nothing, pbolKopfzeilenfeld, Nothing, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Return New List(Of InfoDBKonfig)
            End If

            ' DefaultKonfigurationen is narrowed with the same Bereich and Kopfzeilenfeld criteria
            ' as the database query. String.Equals compares ordinally, so Bereich must match with
            ' exact case.
            Dim lEnumerable As IEnumerable(Of InfoDBKonfig) = DefaultKonfigurationen
            If Not String.IsNullOrEmpty(pstrBereich) Then lEnumerable = lEnumerable.Where(Function(k) String.Equals(k.Bereich, pstrBereich)).ToList
            If pbolKopfzeilenfeld.HasValue Then lEnumerable = lEnumerable.Where(Function(k) k.Kopfzeilenfeld = pbolKopfzeilenfeld.Value).ToList
            For Each lInfoDBKonfigSUCH In lEnumerable
                ' Defaults and stored rows are paired by KonfigurationGUID. A default with a
                ' stored counterpart takes its RecordNr; a default without one keeps the RecordNr
                ' it already carries.
                Dim lInfoDBKonfigDB = lstInfoDBKonfig.FirstOrDefault(Function(k) String.Equals(k.KonfigurationGUID, lInfoDBKonfigSUCH.KonfigurationGUID))
                If Not IsNothing(lInfoDBKonfigDB) Then
                    lInfoDBKonfigSUCH.RecordNr = lInfoDBKonfigDB.RecordNr
                End If
            Next

            Return lEnumerable.ToList

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of InfoDBKonfig)
        End Try
    End Function

    Public Sub Insert(pEntity As InfoDBKonfig, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try

            ' neue KonfigurationGUID generieren
            pEntity.KonfigurationGUID = Guid.NewGuid.ToString.Replace("-", "")

            ' KonfigurationGUID was overwritten above with a new Guid written without hyphens (32
            ' hex digits), and the caller's entity keeps that value. It reaches the database only
            ' if KonfigurationGUID passes the filter.
            Dim lstrSQL As String = SQLInsertString
            Dim lDictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' The insert statement has no RecordNr column, so its parameter has to be dropped as
            ' well.
            lDictParams.Remove(NameOf(pEntity.RecordNr))

            DA.DBNonQuery(DBName, lstrSQL, lDictParams)

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the row identified by pEntity.RecordNr, writing only the filtered, non-key columns.
    ''' </summary>
    Public Sub Update(pEntity As InfoDBKonfig, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim lstrSQL As String = SQLUpdateString
            ' The cached statement has no where clause, so the key condition is appended on each
            ' call without altering the cache.
            lstrSQL &= " where [RecordNr] = @RecordNr"

            Dim lDictParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' RecordNr is removed first; otherwise the Add below would throw on a duplicate key
            ' whenever RecordNr had passed the filter.
            lDictParams.Remove(NameOf(pEntity.RecordNr))

            Dim ldicSQLParams As New Dictionary(Of String, Object)
            lDictParams.ToList.ForEach(Sub(kvp) ldicSQLParams.Add(kvp.Key, kvp.Value))
            ' Re-added unconditionally, so @RecordNr is always supplied even when the filter
            ' excludes RecordNr.
            ldicSQLParams.Add(NameOf(pEntity.RecordNr), pEntity.RecordNr)

            DA.DBNonQuery(DBName, lstrSQL, ldicSQLParams)

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
