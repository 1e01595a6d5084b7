' Maps rows of the Vormaske table to RepVormaske entities and back, building its insert, select
' and update statements from one shared column map. Each DBColumnMapping key is used as SQL
' parameter name, select alias suffix and filter token, and each value is its column name. Every
' instance narrows that map through PropertiesFilter and caches its three statements until the
' filter collection changes. Reads go through the private GetList, which appends a where clause to
' the cached select and turns reader rows into entities with CreateEntityFromDataReader. Writes
' fill their parameters with CreateParamsDictFromEntity, whose keys must match the @key
' placeholders, so a new column has to be added to the mapping, the reader and the parameter
' builder together. Public data methods catch exceptions and report them through a ByRef message
' string; GetListByRepNrList alone throws, for a Nothing list.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

    ''' <summary>
    ''' The repository for the "Vormaske" table. It builds its SQL from DBColumnMapping, limited by
    ''' PropertiesFilter, and caches the statements per instance.
    ''' </summary>
    Public Class RepVormaskeRepository

#Region "Variablen"

        ''' <summary>
        ''' Set once by the constructor and never replaced. Every statement in this class runs
        ''' through it, and it also supplies the qualified table name and, in Delete, the company
        ''' number passed to the synchronisation cleanup.
        ''' </summary>
        Private _DA As DataAccess

        ''' <summary>
        ''' An empty collection means "all mapped columns". Any change to it clears the cached
        ''' insert, select and update strings, so the next access rebuilds them.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' Cached insert statement. An empty string means "not built yet": SQLInsertString builds
        ''' it on first read, and the CollectionChanged handler resets it to empty. The select and
        ''' update caches below follow the same convention.
        ''' </summary>
        Private _SQLInsertString As String = ""
        ''' <summary>
        ''' Read on every query, because GetList puts it in front of each where clause, so caching
        ''' it spares a rebuild on each lookup.
        ''' </summary>
        Private _SQLSelectString As String = ""
        ''' <summary>
        ''' Cached update statement without a where clause; Update appends the RecordNr condition
        ''' each time it reads this.
        ''' </summary>
        Private _SQLUpdateString As String = ""

#End Region

#Region "Properties"

        ''' <summary>
        ''' The constructor does not check pDA for Nothing. With Nothing, each data method fails at
        ''' its first DA call, which sits inside its Try block, so the failure comes back as a
        ''' message.
        ''' </summary>
        Private ReadOnly Property DA() As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Shared by every instance of the repository. It is built on first access of
        ''' DBColumnMapping and is only ever added to by this class.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                ' The IsNothing test makes the build run once; every later read returns the same
                ' dictionary.
                If IsNothing(_DBColumnMapping) Then
                    ' The builders below copy entries in the order this dictionary enumerates
                    ' them, which sets the column order of the generated insert, select and update
                    ' statements.
                    _DBColumnMapping = New Dictionary(Of String, String)

                    With _DBColumnMapping
                        ' RecordNr is the row key. It is kept in the select, removed from the
                        ' insert column list and the update set list, and is the only condition in
                        ' the where clauses of Delete, GetByRecordNr and Update.
                        .Add(NameOf(RepVormaske.RecordNr), NameOf(RepVormaske.RecordNr))
                        ' Literal keys are used where the entity property has another name. For
                        ' example, "RepNr" is filled from PrjRepNr, and "HTelefon" further down is
                        ' filled from HTelefon1. NameOf cannot produce these keys.
                        .Add("RepNr", "RepNr")
                        ' The alias ReparaVormasRepSuchbegriff is read into the property
                        ' Suchbegriff, and @RepSuchbegriff is filled from it. The Rep prefix
                        ' exists only on the key and column side, and the same holds for
                        ' RepBezeichnung, RepEDatum, RepEName, RepBDatum and RepBName.
                        .Add("RepSuchbegriff", "RepSuchbegriff")
                        .Add("RepBezeichnung", "RepBezeichnung")
                        .Add("RepEDatum", "RepEDatum")
                        .Add("RepEName", "RepEName")
                        .Add("RepBDatum", "RepBDatum")
                        .Add("RepBName", "RepBName")
                        .Add(NameOf(RepVormaske.Status), NameOf(RepVormaske.Status))
                        ' LieferungText is read into and written from the property Lieferung, and
                        ' LieferungDatum on the next line from LieferDatum. Both keys are literals
                        ' because neither matches a property name.
                        .Add("LieferungText", "LieferungText")
                        .Add("LieferungDatum", "LieferungDatum")
                        ' From here on most keys and values both come from NameOf. Renaming one of
                        ' these entity properties therefore renames the key, the parameter, the
                        ' alias and the expected column name together, and the database column
                        ' would then have to carry the new name.
                        .Add(NameOf(RepVormaske.HNr), NameOf(RepVormaske.HNr))
                        .Add(NameOf(RepVormaske.HAnrede), NameOf(RepVormaske.HAnrede))
                        .Add(NameOf(RepVormaske.HName1), NameOf(RepVormaske.HName1))
                        .Add(NameOf(RepVormaske.HName2), NameOf(RepVormaske.HName2))
                        .Add(NameOf(RepVormaske.HName3), NameOf(RepVormaske.HName3))
                        .Add(NameOf(RepVormaske.HName4), NameOf(RepVormaske.HName4))
                        .Add(NameOf(RepVormaske.HStraße), NameOf(RepVormaske.HStraße))
                        .Add(NameOf(RepVormaske.HPLZ), NameOf(RepVormaske.HPLZ))
                        .Add(NameOf(RepVormaske.HOrt), NameOf(RepVormaske.HOrt))
                        .Add("HTelefon", "HTelefon")
                        .Add(NameOf(RepVormaske.HFax), NameOf(RepVormaske.HFax))
                        .Add(NameOf(RepVormaske.BNr), NameOf(RepVormaske.BNr))
                        .Add(NameOf(RepVormaske.BAdresse), NameOf(RepVormaske.BAdresse))
                        ' Keys with umlauts or ß go unchanged into parameter names and aliases,
                        ' for example @AuszuführendeArbeiten and
                        ' ReparaVormasAuszuführendeArbeiten.
                        .Add(NameOf(RepVormaske.AuszuführendeArbeiten), NameOf(RepVormaske.AuszuführendeArbeiten))
                        .Add(NameOf(RepVormaske.Bestellzeichen), NameOf(RepVormaske.Bestellzeichen))
                        .Add(NameOf(RepVormaske.Material), NameOf(RepVormaske.Material))
                        .Add(NameOf(RepVormaske.Zeit), NameOf(RepVormaske.Zeit))
                        .Add(NameOf(RepVormaske.Bemerkung), NameOf(RepVormaske.Bemerkung))
                        .Add(NameOf(RepVormaske.Fahrtpauschale), NameOf(RepVormaske.Fahrtpauschale))
                        .Add(NameOf(RepVormaske.Anschreiben), NameOf(RepVormaske.Anschreiben))
                        .Add(NameOf(RepVormaske.Schlußtext), NameOf(RepVormaske.Schlußtext))
                        .Add(NameOf(RepVormaske.MWSt), NameOf(RepVormaske.MWSt))
                        .Add(NameOf(RepVormaske.Werbezeilen1), NameOf(RepVormaske.Werbezeilen1))
                        .Add(NameOf(RepVormaske.Werbezeilen2), NameOf(RepVormaske.Werbezeilen2))
                        .Add(NameOf(RepVormaske.Endwert), NameOf(RepVormaske.Endwert))
                        .Add(NameOf(RepVormaske.RechnungsNr), NameOf(RepVormaske.RechnungsNr))
                        .Add(NameOf(RepVormaske.RechnungsDatum), NameOf(RepVormaske.RechnungsDatum))
                        .Add(NameOf(RepVormaske.GutschriftNr), NameOf(RepVormaske.GutschriftNr))
                        .Add(NameOf(RepVormaske.ZBedSkontoZeit), NameOf(RepVormaske.ZBedSkontoZeit))
                        .Add(NameOf(RepVormaske.ZBedSkonto), NameOf(RepVormaske.ZBedSkonto))
                        .Add(NameOf(RepVormaske.ZBedFrist), NameOf(RepVormaske.ZBedFrist))
                        .Add(NameOf(RepVormaske.ZBedText), NameOf(RepVormaske.ZBedText))
                        .Add(NameOf(RepVormaske.LBed), NameOf(RepVormaske.LBed))
                        .Add(NameOf(RepVormaske.ZuAbschlag), NameOf(RepVormaske.ZuAbschlag))
                        .Add(NameOf(RepVormaske.Sicherheitsleistung), NameOf(RepVormaske.Sicherheitsleistung))
                        .Add(NameOf(RepVormaske.Preisbasis), NameOf(RepVormaske.Preisbasis))
                        .Add(NameOf(RepVormaske.PosStart), NameOf(RepVormaske.PosStart))
                        .Add(NameOf(RepVormaske.PosErhöhen), NameOf(RepVormaske.PosErhöhen))
                        .Add(NameOf(RepVormaske.TitelStart), NameOf(RepVormaske.TitelStart))
                        .Add(NameOf(RepVormaske.TitelErhöhen), NameOf(RepVormaske.TitelErhöhen))
                        .Add(NameOf(RepVormaske.AutoNr), NameOf(RepVormaske.AutoNr))
                        ' This is the one entry whose column name differs from its key: the column
                        ' contains a space. The generated SQL brackets every column, which makes
                        ' this valid. Parameters and aliases use the key, which has no space.
                        .Add(NameOf(RepVormaske.Technischer_Leiter), "Technischer Leiter")
                        .Add(NameOf(RepVormaske.Projektart), NameOf(RepVormaske.Projektart))
                        .Add(NameOf(RepVormaske.Auftragseingang), NameOf(RepVormaske.Auftragseingang))
                        .Add(NameOf(RepVormaske.AusführungGeplantVon), NameOf(RepVormaske.AusführungGeplantVon))
                        .Add(NameOf(RepVormaske.AusführungGeplantBis), NameOf(RepVormaske.AusführungGeplantBis))
                        .Add(NameOf(RepVormaske.AbnahmeAm), NameOf(RepVormaske.AbnahmeAm))
                        .Add(NameOf(RepVormaske.AusführungIstVon), NameOf(RepVormaske.AusführungIstVon))
                        .Add(NameOf(RepVormaske.AusführungIstBis), NameOf(RepVormaske.AusführungIstBis))
                        .Add(NameOf(RepVormaske.Volumen), NameOf(RepVormaske.Volumen))
                        .Add(NameOf(RepVormaske.Angebotsabgabe), NameOf(RepVormaske.Angebotsabgabe))
                        .Add(NameOf(RepVormaske.Zuschlagsfrist), NameOf(RepVormaske.Zuschlagsfrist))
                        .Add(NameOf(RepVormaske.Wetterabhängig), NameOf(RepVormaske.Wetterabhängig))
                        .Add(NameOf(RepVormaske.Währung1), NameOf(RepVormaske.Währung1))
                        .Add(NameOf(RepVormaske.Währung2), NameOf(RepVormaske.Währung2))
                        .Add(NameOf(RepVormaske.AngebotAdresse), NameOf(RepVormaske.AngebotAdresse))
                        .Add(NameOf(RepVormaske.RechnungsAdresse), NameOf(RepVormaske.RechnungsAdresse))
                        .Add(NameOf(RepVormaske.Sachbearbeiter), NameOf(RepVormaske.Sachbearbeiter))
                        .Add(NameOf(RepVormaske.LetztenPreisVerwenden), NameOf(RepVormaske.LetztenPreisVerwenden))
                        .Add(NameOf(RepVormaske.Rundung), NameOf(RepVormaske.Rundung))
                        .Add(NameOf(RepVormaske.DruckAufbewahrung), NameOf(RepVormaske.DruckAufbewahrung))
                        .Add(NameOf(RepVormaske.Lohnanteil), NameOf(RepVormaske.Lohnanteil))
                        .Add(NameOf(RepVormaske.Wiedervorlage), NameOf(RepVormaske.Wiedervorlage))
                        .Add(NameOf(RepVormaske.Synchronisierung), NameOf(RepVormaske.Synchronisierung))
                        .Add(NameOf(RepVormaske.IstSynchronisiert), NameOf(RepVormaske.IstSynchronisiert))
                        .Add(NameOf(RepVormaske.AngebotMailadresse), NameOf(RepVormaske.AngebotMailadresse))
                        .Add(NameOf(RepVormaske.AuftragsbestMailadresse), NameOf(RepVormaske.AuftragsbestMailadresse))
                        .Add(NameOf(RepVormaske.RechnungMailadresse), NameOf(RepVormaske.RechnungMailadresse))
                        .Add(NameOf(RepVormaske.GutschriftMailadresse), NameOf(RepVormaske.GutschriftMailadresse))
                        ' Last entry. A column added after it also needs its own lookup in
                        ' CreateEntityFromDataReader and its own parameter in
                        ' CreateParamsDictFromEntity; without the parameter, inserts and updates
                        ' would contain a placeholder that no dictionary entry supplies.
                        .Add(NameOf(RepVormaske.ArbAufDruckDatum), NameOf(RepVormaske.ArbAufDruckDatum))
                    End With
                End If

                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Passed as the first argument to every DA call in this class.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                ' Only the first six characters of this name are used in TableAlias.
                Return "Repara"
            End Get
        End Property

        ''' <summary>
        ''' Per instance and public, so callers can narrow the columns before a read or write.
        ''' Entries are compared with case-sensitive string equality against mapping keys, and an
        ''' entry that matches no key is ignored by the SQL builders and the parameter builder. The
        ''' cached SQL and the parameters read the filter at different moments, so it should only
        ''' change between calls.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        ''' <summary>
        ''' Private: only Insert reads it.
        ''' </summary>
        Private ReadOnly Property SQLInsertString As String
            Get
                ' Built once and cached until PropertiesFilter changes.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim ltmpSQLStringBuilder As New StringBuilder

                    ' A fresh dictionary is filtered so that the Remove below never touches the
                    ' shared DBColumnMapping.
                    Dim tmpDBColumnMapping As New Dictionary(Of String, String)
                    ' An entry is kept when the filter is empty or names its key, so a filter
                    ' entry that is not a mapping key adds nothing.
                    For Each tmpDictionaryEntry In DBColumnMapping
                        ' Filter entries are compared against mapping keys, not column names. For
                        ' example, to restrict to the tradesperson column, add
                        ' "Technischer_Leiter", not "Technischer Leiter".
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpDictionaryEntry.Key) Then
                            tmpDBColumnMapping.Add(tmpDictionaryEntry.Key, tmpDictionaryEntry.Value)
                        End If
                    Next
                    ' RecordNr is never written on insert. Insert reads it back afterwards by
                    ' RepNr.
                    tmpDBColumnMapping.Remove(NameOf(RepVormaske.RecordNr))

                    ' Both lists are taken from the same dictionary with no change in between, so
                    ' they enumerate in the same order. Column i in the column list therefore
                    ' pairs with @key i in the values list.
                    Dim tmpInsertPropertyDBNames As List(Of String) = tmpDBColumnMapping.Values.ToList
                    Dim tmpInsertPropertyNames As List(Of String) = tmpDBColumnMapping.Keys.ToList

                    ' The statement starts from the qualified table name that DA.GetTableName
                    ' returns for DBName and TableName, the same call every other statement in
                    ' this class uses.
                    ltmpSQLStringBuilder.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' String.Join places "], [" between names, and the surrounding " ([" and "])"
                    ' bracket the first and last, so a filter of only RepNr yields " ([RepNr])".
                    ltmpSQLStringBuilder.Append(" ([" & String.Join("], [", tmpInsertPropertyDBNames) & "])")
                    ' For example, with a filter of "RepNr" and "Status" this yields "insert into
                    ' <table> ([RepNr], [Status]) values (@RepNr, @Status)".
                    ltmpSQLStringBuilder.Append(" values (@" & String.Join(", @", tmpInsertPropertyNames) & ")")

                    _SQLInsertString = ltmpSQLStringBuilder.ToString()
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Private: GetList is its only reader, so every query in this class begins with this text.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                ' Unlike the insert and update builders, this one keeps RecordNr in its list
                ' whenever the filter allows it, so loaded entities carry their row key.
                If String.IsNullOrEmpty(_SQLSelectString) Then

                    Dim ltmpSQLStringBuilder As New StringBuilder

                    ' Filtered with the same test as the insert and update builders, so one filter
                    ' selects the same keys in all three statements, apart from RecordNr.
                    Dim tmpDBColumnMapping As New Dictionary(Of String, String)
                    For Each tmpDictionaryEntry In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpDictionaryEntry.Key) Then
                            tmpDBColumnMapping.Add(tmpDictionaryEntry.Key, tmpDictionaryEntry.Value)
                        End If
                    Next

                    ltmpSQLStringBuilder.Append("select ")
                    For Each tmpDictionaryEntry In tmpDBColumnMapping
                        ' For example, the RepNr entry produces "ReparaVormas.[RepNr] as
                        ' [ReparaVormasRepNr], ".
                        ltmpSQLStringBuilder.Append(TableAlias & ".[" & tmpDictionaryEntry.Value & "] as [" & TableAlias & tmpDictionaryEntry.Key & "], ")
                    Next
                    ' Strips the ", " left after the last column. This assumes at least one mapped
                    ' key passes the filter.
                    ltmpSQLStringBuilder.Remove(ltmpSQLStringBuilder.Length - 2, 2)
                    ' The select ends at the from clause. GetList appends any where clause
                    ' directly after the alias.
                    ltmpSQLStringBuilder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = ltmpSQLStringBuilder.ToString()
                End If

                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Private: only Update reads it, and appends the where clause itself.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Built once and cached until PropertiesFilter changes.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim ltmpSQLStringBuilder As New StringBuilder

                    Dim tmpDBColumnMapping As New Dictionary(Of String, String)
                    For Each tmpDictionaryEntry In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(tmpDictionaryEntry.Key) Then
                            tmpDBColumnMapping.Add(tmpDictionaryEntry.Key, tmpDictionaryEntry.Value)
                        End If
                    Next

                    ' RecordNr stays out of the set list. It is used only in the where clause that
                    ' Update appends.
                    tmpDBColumnMapping.Remove(NameOf(RepVormaske.RecordNr))

                    ' The result has no where clause. Every caller must append one, as Update
                    ' does, or the statement applies to every row in the table.
                    ltmpSQLStringBuilder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    ' Each pair becomes "[column]=@key, ". For example, a filter of Status and
                    ' Technischer_Leiter yields "update <table> set [Status]=@Status, [Technischer
                    ' Leiter]=@Technischer_Leiter" once the trailing separator is cut.
                    For Each tmpDictionaryEntry In tmpDBColumnMapping
                        ltmpSQLStringBuilder.Append("[" & tmpDictionaryEntry.Value & "]=@" & tmpDictionaryEntry.Key & ", ")
                    Next
                    ' Cuts the ", " after the last assignment, in the same way as the select
                    ' builder.
                    ltmpSQLStringBuilder.Remove(ltmpSQLStringBuilder.Length - 2, 2)

                    _SQLUpdateString = ltmpSQLStringBuilder.ToString()
                End If

                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Friend and Shared; it depends only on the two constant names, so every instance and the
        ''' Shared reader method compute the same alias.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' For example, "Repara" and "Vormaske" give "ReparaVormas". Every select column is
                ' aliased with this prefix, for example "ReparaVormasRepNr". Every where clause
                ' built in this class qualifies its columns with it.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Combined with DBName in DA.GetTableName for every statement this class runs.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Vormaske"
            End Get
        End Property

#End Region

#Region "Event-Handlers"

        ''' <summary>
        ''' Any change to the collection, whether add, remove, replace or clear, invalidates all
        ''' three cached statements.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' All three caches are reset together because each builder reads the filter; a stale
            ' statement would disagree with the parameters that CreateParamsDictFromEntity builds
            ' from the current filter.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub
#End Region

#Region "Constructor"

        ''' <summary>
        ''' The filter collection already exists here, because field initialisers run before the
        ''' constructor body, so the handler can be attached to it directly.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            Me._DA = pDA

            ' Removing before adding keeps the handler subscribed exactly once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region

#Region "Create-Methods"

        ''' <summary>
        ''' Looks up each value by its alias (TableAlias &amp; key), not by ordinal position. A
        ''' column left out by PropertiesFilter is absent from the reader, so that property keeps
        ''' its default value. The method is Shared so it can be handed to DBSelect as a delegate.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As RepVormaske
            ' List.IndexOf uses ordinal, case-sensitive string equality. The aliases built in
            ' SQLSelectString must therefore match these names exactly, including case.
            Dim tmpColumnList = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            ' The entity is filled property by property. Each lookup finds the column index by its
            ' alias name, so the order of columns in the reader does not matter.
            Dim tmpEntity As New RepVormaske
            With tmpEntity
                ' A filter without RecordNr leaves RecordNr unset on every loaded entity. Update
                ' takes its where value from pEntity.RecordNr, so RecordNr should stay in the
                ' filter for entities that will be passed to Update.
                Dim tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.RecordNr))
                If tmpIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepNr")
                ' Here the literal key RepNr is tied to the property PrjRepNr on the read side;
                ' CreateParamsDictFromEntity ties them on the write side, so both places must
                ' change together.
                If tmpIndex >= 0 Then .PrjRepNr = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepSuchbegriff")
                ' Suchbegriff and the other unprefixed properties on the following lines are found
                ' through literal Rep-prefixed aliases, so renaming those properties does not
                ' change these lookups.
                If tmpIndex >= 0 Then .Suchbegriff = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepBezeichnung")
                If tmpIndex >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepEDatum")
                If tmpIndex >= 0 Then .EDatum = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepEName")
                If tmpIndex >= 0 Then .EName = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepBDatum")
                If tmpIndex >= 0 Then .BDatum = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "RepBName")
                If tmpIndex >= 0 Then .BName = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Status))
                If tmpIndex >= 0 Then .Status = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "LieferungText")
                ' A typo in one of these literal aliases is not caught by the compiler: IndexOf
                ' returns -1 and the property silently stays unset.
                If tmpIndex >= 0 Then .Lieferung = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "LieferungDatum")
                If tmpIndex >= 0 Then .LieferDatum = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HNr))
                If tmpIndex >= 0 Then .HNr = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HAnrede))
                If tmpIndex >= 0 Then .HAnrede = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HName1))
                If tmpIndex >= 0 Then .HName1 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HName2))
                If tmpIndex >= 0 Then .HName2 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HName3))
                If tmpIndex >= 0 Then .HName3 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HName4))
                If tmpIndex >= 0 Then .HName4 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HStraße))
                If tmpIndex >= 0 Then .HStraße = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HPLZ))
                If tmpIndex >= 0 Then .HPLZ = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HOrt))
                If tmpIndex >= 0 Then .HOrt = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & "HTelefon")
                If tmpIndex >= 0 Then .HTelefon1 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.HFax))
                If tmpIndex >= 0 Then .HFax = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.BNr))
                If tmpIndex >= 0 Then .BNr = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.BAdresse))
                If tmpIndex >= 0 Then .BAdresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AuszuführendeArbeiten))
                If tmpIndex >= 0 Then .AuszuführendeArbeiten = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Bestellzeichen))
                If tmpIndex >= 0 Then .Bestellzeichen = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Material))
                If tmpIndex >= 0 Then .Material = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Zeit))
                If tmpIndex >= 0 Then .Zeit = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Bemerkung))
                If tmpIndex >= 0 Then .Bemerkung = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Fahrtpauschale))
                If tmpIndex >= 0 Then .Fahrtpauschale = DataAccess.CBool(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Anschreiben))
                If tmpIndex >= 0 Then .Anschreiben = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Schlußtext))
                If tmpIndex >= 0 Then .Schlußtext = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.MWSt))
                If tmpIndex >= 0 Then .MWSt = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Werbezeilen1))
                If tmpIndex >= 0 Then .Werbezeilen1 = DataAccess.CBool(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Werbezeilen2))
                If tmpIndex >= 0 Then .Werbezeilen2 = DataAccess.CBool(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Endwert))
                If tmpIndex >= 0 Then .Endwert = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.RechnungsNr))
                If tmpIndex >= 0 Then .RechnungsNr = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.RechnungsDatum))
                If tmpIndex >= 0 Then .RechnungsDatum = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.GutschriftNr))
                If tmpIndex >= 0 Then .GutschriftNr = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.ZBedSkontoZeit))
                If tmpIndex >= 0 Then .ZBedSkontoZeit = DataAccess.CInt(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.ZBedSkonto))
                If tmpIndex >= 0 Then .ZBedSkonto = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.ZBedFrist))
                If tmpIndex >= 0 Then .ZBedFrist = DataAccess.CInt(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.ZBedText))
                If tmpIndex >= 0 Then .ZBedText = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.LBed))
                If tmpIndex >= 0 Then .LBed = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.ZuAbschlag))
                If tmpIndex >= 0 Then .ZuAbschlag = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Sicherheitsleistung))
                If tmpIndex >= 0 Then .Sicherheitsleistung = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Preisbasis))
                If tmpIndex >= 0 Then .Preisbasis = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.PosStart))
                If tmpIndex >= 0 Then .PosStart = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.PosErhöhen))
                If tmpIndex >= 0 Then .PosErhöhen = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.TitelStart))
                If tmpIndex >= 0 Then .TitelStart = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.TitelErhöhen))
                If tmpIndex >= 0 Then .TitelErhöhen = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AutoNr))
                If tmpIndex >= 0 Then .AutoNr = DataAccess.CBool(pDataReader(tmpIndex))
                ' The key Technischer_Leiter is used here, not the column name with the space,
                ' because the select aliases each column by its key.
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Technischer_Leiter))
                If tmpIndex >= 0 Then .Technischer_Leiter = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Projektart))
                If tmpIndex >= 0 Then .Projektart = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Auftragseingang))
                If tmpIndex >= 0 Then .Auftragseingang = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AusführungGeplantVon))
                If tmpIndex >= 0 Then .AusführungGeplantVon = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AusführungGeplantBis))
                If tmpIndex >= 0 Then .AusführungGeplantBis = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AbnahmeAm))
                If tmpIndex >= 0 Then .AbnahmeAm = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AusführungIstVon))
                If tmpIndex >= 0 Then .AusführungIstVon = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AusführungIstBis))
                If tmpIndex >= 0 Then .AusführungIstBis = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Volumen))
                If tmpIndex >= 0 Then .Volumen = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Angebotsabgabe))
                If tmpIndex >= 0 Then .Angebotsabgabe = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Zuschlagsfrist))
                If tmpIndex >= 0 Then .Zuschlagsfrist = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Wetterabhängig))
                If tmpIndex >= 0 Then .Wetterabhängig = DataAccess.CInt(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Währung1))
                If tmpIndex >= 0 Then .Währung1 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Währung2))
                If tmpIndex >= 0 Then .Währung2 = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AngebotAdresse))
                If tmpIndex >= 0 Then .AngebotAdresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.RechnungsAdresse))
                If tmpIndex >= 0 Then .RechnungsAdresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Sachbearbeiter))
                If tmpIndex >= 0 Then .Sachbearbeiter = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.LetztenPreisVerwenden))
                If tmpIndex >= 0 Then .LetztenPreisVerwenden = DataAccess.CBool(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Rundung))
                If tmpIndex >= 0 Then .Rundung = DataAccess.CInt(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.DruckAufbewahrung))
                If tmpIndex >= 0 Then .DruckAufbewahrung = DataAccess.CInt(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Lohnanteil))
                If tmpIndex >= 0 Then .Lohnanteil = DataAccess.CDbl(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Wiedervorlage))
                If tmpIndex >= 0 Then .Wiedervorlage = DataAccess.CDate(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.Synchronisierung))
                If tmpIndex >= 0 Then .Synchronisierung = DataAccess.CBool(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.IstSynchronisiert))
                If tmpIndex >= 0 Then .IstSynchronisiert = DataAccess.CBool(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AngebotMailadresse))
                If tmpIndex >= 0 Then .AngebotMailadresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.AuftragsbestMailadresse))
                If tmpIndex >= 0 Then .AuftragsbestMailadresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.RechnungMailadresse))
                If tmpIndex >= 0 Then .RechnungMailadresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.GutschriftMailadresse))
                If tmpIndex >= 0 Then .GutschriftMailadresse = DataAccess.CStr(pDataReader(tmpIndex))
                tmpIndex = tmpColumnList.IndexOf(TableAlias & NameOf(RepVormaske.ArbAufDruckDatum))
                ' Last lookup. A newly mapped column needs its own pair of lines here, or it is
                ' selected but never copied to the entity.
                If tmpIndex >= 0 Then .ArbAufDruckDatum = DataAccess.CDate(pDataReader(tmpIndex))

            End With
            Return tmpEntity
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As RepVormaske) As Dictionary(Of String, Object)
            Dim ltmpParamsDict As New Dictionary(Of String, Object)
            With ltmpParamsDict
                ' The key is added even for a new entity. Callers decide whether RecordNr belongs
                ' in the statement.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.RecordNr)) Then .Add(NameOf(RepVormaske.RecordNr), pEntity.RecordNr)
                ' The literal key RepNr is filled from PrjRepNr, the same property Insert uses for
                ' its read-back of the new RecordNr.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepNr") Then .Add("RepNr", pEntity.PrjRepNr)
                ' Each line repeats the filter test instead of consulting DBColumnMapping, so a
                ' key added to or removed from the mapping must be added or removed here by hand.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepSuchbegriff") Then .Add("RepSuchbegriff", pEntity.Suchbegriff)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepBezeichnung") Then .Add("RepBezeichnung", pEntity.Bezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepEDatum") Then .Add("RepEDatum", pEntity.EDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepEName") Then .Add("RepEName", pEntity.EName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepBDatum") Then .Add("RepBDatum", pEntity.BDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepBName") Then .Add("RepBName", pEntity.BName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Status)) Then .Add(NameOf(RepVormaske.Status), pEntity.Status)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferungText") Then .Add("LieferungText", pEntity.Lieferung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferungDatum") Then .Add("LieferungDatum", pEntity.LieferDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HNr)) Then .Add(NameOf(RepVormaske.HNr), pEntity.HNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HAnrede)) Then .Add(NameOf(RepVormaske.HAnrede), pEntity.HAnrede)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HName1)) Then .Add(NameOf(RepVormaske.HName1), pEntity.HName1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HName2)) Then .Add(NameOf(RepVormaske.HName2), pEntity.HName2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HName3)) Then .Add(NameOf(RepVormaske.HName3), pEntity.HName3)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HName4)) Then .Add(NameOf(RepVormaske.HName4), pEntity.HName4)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HStraße)) Then .Add(NameOf(RepVormaske.HStraße), pEntity.HStraße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HPLZ)) Then .Add(NameOf(RepVormaske.HPLZ), pEntity.HPLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HOrt)) Then .Add(NameOf(RepVormaske.HOrt), pEntity.HOrt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HTelefon") Then .Add("HTelefon", pEntity.HTelefon1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.HFax)) Then .Add(NameOf(RepVormaske.HFax), pEntity.HFax)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.BNr)) Then .Add(NameOf(RepVormaske.BNr), pEntity.BNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.BAdresse)) Then .Add(NameOf(RepVormaske.BAdresse), pEntity.BAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AuszuführendeArbeiten)) Then .Add(NameOf(RepVormaske.AuszuführendeArbeiten), pEntity.AuszuführendeArbeiten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Bestellzeichen)) Then .Add(NameOf(RepVormaske.Bestellzeichen), pEntity.Bestellzeichen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Material)) Then .Add(NameOf(RepVormaske.Material), pEntity.Material)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Zeit)) Then .Add(NameOf(RepVormaske.Zeit), pEntity.Zeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Bemerkung)) Then .Add(NameOf(RepVormaske.Bemerkung), pEntity.Bemerkung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Fahrtpauschale)) Then .Add(NameOf(RepVormaske.Fahrtpauschale), pEntity.Fahrtpauschale)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Anschreiben)) Then .Add(NameOf(RepVormaske.Anschreiben), pEntity.Anschreiben)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Schlußtext)) Then .Add(NameOf(RepVormaske.Schlußtext), pEntity.Schlußtext)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.MWSt)) Then .Add(NameOf(RepVormaske.MWSt), pEntity.MWSt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Werbezeilen1)) Then .Add(NameOf(RepVormaske.Werbezeilen1), pEntity.Werbezeilen1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Werbezeilen2)) Then .Add(NameOf(RepVormaske.Werbezeilen2), pEntity.Werbezeilen2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Endwert)) Then .Add(NameOf(RepVormaske.Endwert), pEntity.Endwert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.RechnungsNr)) Then .Add(NameOf(RepVormaske.RechnungsNr), pEntity.RechnungsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.RechnungsDatum)) Then .Add(NameOf(RepVormaske.RechnungsDatum), pEntity.RechnungsDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.GutschriftNr)) Then .Add(NameOf(RepVormaske.GutschriftNr), pEntity.GutschriftNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.ZBedSkontoZeit)) Then .Add(NameOf(RepVormaske.ZBedSkontoZeit), pEntity.ZBedSkontoZeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.ZBedSkonto)) Then .Add(NameOf(RepVormaske.ZBedSkonto), pEntity.ZBedSkonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.ZBedFrist)) Then .Add(NameOf(RepVormaske.ZBedFrist), pEntity.ZBedFrist)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.ZBedText)) Then .Add(NameOf(RepVormaske.ZBedText), pEntity.ZBedText)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.LBed)) Then .Add(NameOf(RepVormaske.LBed), pEntity.LBed)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.ZuAbschlag)) Then .Add(NameOf(RepVormaske.ZuAbschlag), pEntity.ZuAbschlag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Sicherheitsleistung)) Then .Add(NameOf(RepVormaske.Sicherheitsleistung), pEntity.Sicherheitsleistung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Preisbasis)) Then .Add(NameOf(RepVormaske.Preisbasis), pEntity.Preisbasis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.PosStart)) Then .Add(NameOf(RepVormaske.PosStart), pEntity.PosStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.PosErhöhen)) Then .Add(NameOf(RepVormaske.PosErhöhen), pEntity.PosErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.TitelStart)) Then .Add(NameOf(RepVormaske.TitelStart), pEntity.TitelStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.TitelErhöhen)) Then .Add(NameOf(RepVormaske.TitelErhöhen), pEntity.TitelErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AutoNr)) Then .Add(NameOf(RepVormaske.AutoNr), pEntity.AutoNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Technischer_Leiter)) Then .Add(NameOf(RepVormaske.Technischer_Leiter), pEntity.Technischer_Leiter)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Projektart)) Then .Add(NameOf(RepVormaske.Projektart), pEntity.Projektart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Auftragseingang)) Then .Add(NameOf(RepVormaske.Auftragseingang), pEntity.Auftragseingang)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AusführungGeplantVon)) Then .Add(NameOf(RepVormaske.AusführungGeplantVon), pEntity.AusführungGeplantVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AusführungGeplantBis)) Then .Add(NameOf(RepVormaske.AusführungGeplantBis), pEntity.AusführungGeplantBis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AbnahmeAm)) Then .Add(NameOf(RepVormaske.AbnahmeAm), pEntity.AbnahmeAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AusführungIstVon)) Then .Add(NameOf(RepVormaske.AusführungIstVon), pEntity.AusführungIstVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AusführungIstBis)) Then .Add(NameOf(RepVormaske.AusführungIstBis), pEntity.AusführungIstBis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Volumen)) Then .Add(NameOf(RepVormaske.Volumen), pEntity.Volumen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Angebotsabgabe)) Then .Add(NameOf(RepVormaske.Angebotsabgabe), pEntity.Angebotsabgabe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Zuschlagsfrist)) Then .Add(NameOf(RepVormaske.Zuschlagsfrist), pEntity.Zuschlagsfrist)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Wetterabhängig)) Then .Add(NameOf(RepVormaske.Wetterabhängig), pEntity.Wetterabhängig)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Währung1)) Then .Add(NameOf(RepVormaske.Währung1), pEntity.Währung1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Währung2)) Then .Add(NameOf(RepVormaske.Währung2), pEntity.Währung2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AngebotAdresse)) Then .Add(NameOf(RepVormaske.AngebotAdresse), pEntity.AngebotAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.RechnungsAdresse)) Then .Add(NameOf(RepVormaske.RechnungsAdresse), pEntity.RechnungsAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Sachbearbeiter)) Then .Add(NameOf(RepVormaske.Sachbearbeiter), pEntity.Sachbearbeiter)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.LetztenPreisVerwenden)) Then .Add(NameOf(RepVormaske.LetztenPreisVerwenden), pEntity.LetztenPreisVerwenden)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Rundung)) Then .Add(NameOf(RepVormaske.Rundung), pEntity.Rundung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.DruckAufbewahrung)) Then .Add(NameOf(RepVormaske.DruckAufbewahrung), pEntity.DruckAufbewahrung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Lohnanteil)) Then .Add(NameOf(RepVormaske.Lohnanteil), pEntity.Lohnanteil)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Wiedervorlage)) Then .Add(NameOf(RepVormaske.Wiedervorlage), pEntity.Wiedervorlage)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.Synchronisierung)) Then .Add(NameOf(RepVormaske.Synchronisierung), pEntity.Synchronisierung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.IstSynchronisiert)) Then .Add(NameOf(RepVormaske.IstSynchronisiert), pEntity.IstSynchronisiert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AngebotMailadresse)) Then .Add(NameOf(RepVormaske.AngebotMailadresse), pEntity.AngebotMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.AuftragsbestMailadresse)) Then .Add(NameOf(RepVormaske.AuftragsbestMailadresse), pEntity.AuftragsbestMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.RechnungMailadresse)) Then .Add(NameOf(RepVormaske.RechnungMailadresse), pEntity.RechnungMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.GutschriftMailadresse)) Then .Add(NameOf(RepVormaske.GutschriftMailadresse), pEntity.GutschriftMailadresse)
                ' A duplicate key in this list would throw from Dictionary.Add, and Insert and
                ' Update would then report it through their error message.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(RepVormaske.ArbAufDruckDatum)) Then .Add(NameOf(RepVormaske.ArbAufDruckDatum), pEntity.ArbAufDruckDatum)

            End With
            Return ltmpParamsDict
        End Function

#End Region

#Region "Repo-Methods"

        ''' <summary>
        ''' Deletes one template by record number and, in the same scope, its cloud synchronisation
        ''' entries. Errors are returned in prefstrErrMsg, not thrown. The message is empty on
        ''' success.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            ' Cleared first so that text left from an earlier call cannot be read as a failure of
            ' this one; the other data methods start the same way.
            prefstrErrMsg = ""
            Try
                ' RepNr has to be read before the row is deleted, because the synchronisation
                ' entries are keyed by it. This read runs outside the transaction scope.
                Dim tmpSQL As String = "select RepNr from " & DA.GetTableName(DBName, TableName) & " where RecordNr = @RecordNr"
                Dim tmpParamDict As New Dictionary(Of String, Object)
                tmpParamDict.Add(NameOf(RepVormaske.RecordNr), pintRecordNr)

                ' The value read here goes through DataAccess.CStr and is then embedded in the
                ' synchronisation reference built below.
                Dim tmpRepNr As String = DataAccess.CStr(DA.DBScalar(DBName, tmpSQL, tmpParamDict))
                ' Complete is reached only after both the synchronisation entries and the row have
                ' been deleted. An early exit or an exception leaves the scope uncompleted.
                Using TScope = TransactionScopeFactory.CreateScope()
                    ' Built on this repository's DataAccess. Its delete call writes any error into
                    ' prefstrErrMsg, which is passed ByRef, so the check below sees it directly.
                    Dim TeltaLiaCloudGlobalSynchroRepo As New TeltaLiaCloudGlobalSynchroRepository(DA)
                    ' The reference is built from the enum name plus a space plus the RepNr. For
                    ' example, RepNr "R100" gives "Reparatur R100".
                    TeltaLiaCloudGlobalSynchroRepo.DeleteByBezugAufFirmenNr(EnumBezug.Reparatur.ToString & " " & tmpRepNr, DA.GetFirmenNrFromView(DBName), prefstrErrMsg)
                    ' The error text from the synchronisation repository is passed back to the
                    ' caller unchanged, and the template row is not deleted.
                    If prefstrErrMsg <> "" Then
                        Exit Sub
                    End If
                    ' This statement names the table without an alias, so the where clause
                    ' brackets the column directly instead of qualifying it.
                    tmpSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                    ' The parameter dictionary is reused for the delete statement with the same
                    ' single RecordNr value.
                    tmpParamDict.Clear()
                    tmpParamDict.Add(NameOf(RepVormaske.RecordNr), pintRecordNr)
                    ' Runs only after the synchronisation delete reported no error. A RecordNr
                    ' that matches no row deletes nothing here, and no message is set for that
                    ' case.
                    DA.DBNonQuery(DBName, tmpSQL, tmpParamDict)

                    ' Last step inside the scope; an exception from either delete jumps past it to
                    ' the Catch below.
                    TScope.Complete()
                End Using
            Catch ex As Exception
                ' Exceptions become an error message. Callers must check prefstrErrMsg instead of
                ' catching.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first match, or Nothing if there is no match or an error occurred. In the
        ''' error case prefstrErrMsg is set.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As RepVormaske
            ' Assigning the function name sets the default result, so every path that does not
            ' return an entity ends with Nothing, the error path included.
            GetByRecordNr = Nothing
            prefstrErrMsg = ""
            Try
                ' The where clause must use TableAlias because the base select names the table by
                ' that alias.
                Dim tmpWhereClause = "where " & TableAlias & "." & "[" & NameOf(RepVormaske.RecordNr) & "] = @" & NameOf(RepVormaske.RecordNr)
                Dim tmpQueryParams As New Dictionary(Of String, Object)
                tmpQueryParams.Add(NameOf(RepVormaske.RecordNr), pintRecordNr)
                ' GetList catches its own errors, writes them into the same ByRef variable and
                ' returns an empty list, so a query failure reaches the caller as Nothing together
                ' with a message.
                Dim tmpEntityList = GetList(tmpWhereClause, tmpQueryParams, prefstrErrMsg)

                ' Only the first row is returned; any further rows with the same RecordNr are
                ' ignored.
                If tmpEntityList.Count > 0 Then
                    Return tmpEntityList(0)
                End If

            Catch ex As Exception
                ' Catches exceptions raised in this method itself; failures inside GetList have
                ' already been turned into a message there.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Function

        ''' <summary>
        ''' Returns only the first matching row, even if several templates share the RepNr.
        ''' </summary>
        Public Function GetByRepNr(pstrRepNr As String, ByRef prefstrErrMsg As String) As RepVormaske
            GetByRepNr = Nothing
            prefstrErrMsg = ""
            Try
                ' For an empty or Nothing RepNr, rows whose RepNr is NULL also match, because "=
                ' @RepNr" alone never matches NULL in SQL. For example, it becomes "where
                ' (ReparaVormas.[RepNr] = @RepNr or ReparaVormas.[RepNr] is null)".
                Dim tmpWhereClause = "where (" & TableAlias & "." & "[RepNr] = @RepNr" & If(String.IsNullOrEmpty(pstrRepNr), " or " & TableAlias & "." & "[RepNr] is null)", ")")
                Dim tmpQueryParams As New Dictionary(Of String, Object)
                ' For Nothing the parameter value is Nothing; for "" it is the empty string, so an
                ' empty RepNr matches rows holding "" as well as rows where RepNr is NULL.
                tmpQueryParams.Add("RepNr", pstrRepNr)
                Dim tmpEntityList = GetList(tmpWhereClause, tmpQueryParams, prefstrErrMsg)

                If tmpEntityList.Count > 0 Then
                    ' The select has no order by, so when several templates share a RepNr, which
                    ' one comes first is left to the database.
                    Return tmpEntityList(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Function

        ''' <summary>
        ''' This is the common query path. pstrAddSQL is appended after the table alias, so it must
        ''' be empty or start with a clause such as "where". On error the result is an empty list
        ''' and prefstrErrMsg is set.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            GetList = New List(Of RepVormaske)
            prefstrErrMsg = ""
            Try
                ' A single space separates the select from pstrAddSQL. With an empty pstrAddSQL
                ' the statement ends with that space and returns every row.
                Dim ltmpSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only RepVormaske instances, so Nothing entries in the result are
                ' dropped.
                GetList = DA.DBSelect(DBName, ltmpSQL, pdicParams, AddressOf RepVormaskeRepository.CreateEntityFromDataReader, Nothing).OfType(Of RepVormaske).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Function

        ''' <summary>
        ''' Runs the base select with no extra clause, so it returns every row in the table, limited
        ''' to the columns allowed by PropertiesFilter.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            ' Nothing is passed for the parameters because this statement has no placeholders.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function
        ''' <summary>
        ''' Returns every template whose HNr equals pstrHNr, with no ordering applied. The list is
        ''' empty when nothing matches or when an error occurred, and in the error case
        ''' prefstrErrMsg is set.
        ''' </summary>
        Public Function GetListByHNr(pstrHNr As String, ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            prefstrErrMsg = ""
            Try
                ' The same NULL handling as GetByRepNr applies: an empty or Nothing HNr also
                ' returns rows whose HNr is NULL.
                Dim tmpWhereClause = "where (" & TableAlias & "." & "[" & NameOf(RepVormaske.HNr) & "] = @" & NameOf(RepVormaske.HNr) & If(String.IsNullOrEmpty(pstrHNr), " or " & TableAlias & "." & "[" & NameOf(RepVormaske.HNr) & "] is null)", ")")
                Dim pdicParams As New Dictionary(Of String, Object)
                pdicParams.Add(NameOf(RepVormaske.HNr), pstrHNr)
                ' GetList sets prefstrErrMsg itself, so the Catch below only handles exceptions
                ' raised while the clause and parameters are built.
                Return GetList(tmpWhereClause, pdicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                Return New List(Of RepVormaske)
            End Try
        End Function

        ''' <summary>
        ''' A Nothing list throws before the Try block, so it is not turned into an error message.
        ''' An empty list returns an empty result without querying.
        ''' </summary>
        Public Function GetListByRepNrList(plisRepNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            If IsNothing(plisRepNrList) Then
                Throw New ArgumentNullException(NameOf(plisRepNrList))
            End If

            prefstrErrMsg = ""
            Try
                ' Without this return the loop would not run, and cutting four characters from
                ' "where (" would leave "whe)" as the clause.
                If plisRepNrList.Count = 0 Then Return New List(Of RepVormaske)

                Dim ltmpWhereClause = "where ("
                Dim ltmpQueryParams As New Dictionary(Of String, Object)

                ' The index is incremented before use, so parameter names run from RepNr1 up to
                ' RepNrN for N entries.
                Dim tmpIndex As Integer = 0
                For Each strRepNr In plisRepNrList
                    tmpIndex += 1
                    ' Each entry gets its own numbered parameter. For example, two entries give
                    ' "where (ReparaVormas.[RepNr] = @RepNr1 or ReparaVormas.[RepNr] = @RepNr2)".
                    ' A duplicate entry adds a redundant condition, but the matching row is still
                    ' returned only once.
                    ltmpWhereClause &= TableAlias & "." & "[RepNr] = @RepNr" & tmpIndex.ToString & " or "
                    ' Dictionary.Add cannot collide here, because each index is new even when the
                    ' same RepNr appears twice in the list.
                    ltmpQueryParams.Add("RepNr" & tmpIndex.ToString, strRepNr)
                Next
                ' Removes the trailing " or " (4 characters) and closes the parenthesis.
                ltmpWhereClause = ltmpWhereClause.Substring(0, ltmpWhereClause.Length - 4) & ")"

                Return GetList(ltmpWhereClause, ltmpQueryParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                Return New List(Of RepVormaske)
            End Try
        End Function

        ''' <summary>
        ''' Inserts the entity without RecordNr, then reads the new RecordNr back by RepNr into
        ''' pEntity. This relies on PrjRepNr identifying the new row. The lookup uses PrjRepNr even
        ''' when PropertiesFilter leaves RepNr out of the insert.
        ''' </summary>
        Public Sub Insert(pEntity As RepVormaske, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Reading SQLInsertString inside the Try means that a failure while building it,
                ' for example in GetTableName, is reported through prefstrErrMsg.
                Dim ltmpSQL As String = SQLInsertString
                Dim ltmpParamsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' NameOf(pEntity.RecordNr) yields "RecordNr", the same key that
                ' CreateParamsDictFromEntity used.
                ltmpParamsDict.Remove(NameOf(pEntity.RecordNr))

                ' pEntity is not changed until the read-back below succeeds, so after a failed
                ' insert it keeps its previous RecordNr.
                DA.DBNonQuery(DBName, ltmpSQL, ltmpParamsDict)
                ' The query has no order by, so if several rows share the RepNr, the code does not
                ' fix which row's RecordNr is read back.
                ltmpSQL = "select RecordNr from " & DA.GetTableName(DBName, TableName) & " where RepNr=@RepNr"
                ' The insert parameters are cleared because the read-back needs only @RepNr.
                ltmpParamsDict.Clear()
                ltmpParamsDict.Add("RepNr", pEntity.PrjRepNr)
                ' Writing into pEntity is how the caller receives the new key; the method itself
                ' returns nothing.
                pEntity.RecordNr = DataAccess.CInt(DA.DBScalar(DBName, ltmpSQL, ltmpParamsDict))
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Updates the row with pEntity.RecordNr, writing only the columns allowed by
        ''' PropertiesFilter. Errors are returned in prefstrErrMsg.
        ''' </summary>
        Public Sub Update(pEntity As RepVormaske, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The update statement is built without the table alias, so the where clause names
                ' the column directly.
                Dim ltmpSQL As String = SQLUpdateString & " where [" & NameOf(RepVormaske.RecordNr) & "] = @" & NameOf(RepVormaske.RecordNr)
                Dim ltmpParamsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Removing RecordNr and then adding it again below guarantees that the parameter
                ' is present exactly once. This holds even when PropertiesFilter excludes
                ' RecordNr, and the where clause always needs it.
                ltmpParamsDict.Remove(NameOf(pEntity.RecordNr))

                ' A second dictionary receives the remaining parameters, copied one by one, and
                ' then RecordNr as its last entry.
                Dim tmpParams As New Dictionary(Of String, Object)
                ltmpParamsDict.ToList.ForEach(Sub(kvp) tmpParams.Add(kvp.Key, kvp.Value))
                ' Taken from pEntity.RecordNr regardless of the filter, so the entity must carry
                ' the row key it was loaded with.
                tmpParams.Add(NameOf(RepVormaske.RecordNr), pEntity.RecordNr)

                ' A RecordNr that matches no row updates nothing, and this method reports no error
                ' for that case.
                DA.DBNonQuery(DBName, ltmpSQL, tmpParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

#End Region

    End Class

End Namespace
