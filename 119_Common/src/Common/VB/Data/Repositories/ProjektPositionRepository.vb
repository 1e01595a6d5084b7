' Reads and writes rows of the Position2 table in the Projek database as ProjektPosition entities,
' building its insert, select and update SQL from one shared property-to-column map. A
' per-instance PropertiesFilter narrows which columns take part: when it is empty every mapped
' column is used, and each change to it clears the cached SQL strings so they are rebuilt on next
' use. Reads go through the private GetList, which appends a where clause to the aliased select
' and passes CreateEntityFromDataReader to DataAccess as the row callback. Writes pair the cached
' insert or update text with a parameter dictionary built from the entity under the same filter.
' Every public method reports failure through a ByRef error string instead of throwing. Delete
' removes a position's dependent Arbeitsfortschritt rows inside one transaction scope before
' removing the position itself.
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Extensions
Imports System.Text

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Repository for ProjektPosition rows. The SQL caches and PropertiesFilter belong to each
    ''' instance, so a caller that needs a narrower column set can create its own instance, as
    ''' Delete does, without altering another instance's SQL.
    ''' </summary>
    Public Class ProjektPositionRepository
        ''' <summary>
        ''' DataAccess supplied by the constructor. It resolves the physical table name and runs
        ''' every query and command, and it is handed on to the helper repositories that Delete
        ''' creates.
        ''' </summary>
        Private ReadOnly _DA As DataAccess
        ''' <summary>
        ''' Entity property names (keys of DBColumnMapping) that take part in SQL and parameter
        ''' building; an empty collection means all mapped columns. Names that are not mapping keys
        ''' add nothing to the SQL. Any add, remove or clear raises CollectionChanged, which empties
        ''' the three cached SQL strings below. The same filter shapes both the statement text and
        ''' the parameter dictionary, so both must be built under the same filter contents.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' Cache for SQLInsertString; an empty string means not built yet, so the getter rebuilds
        ''' it on the next read.
        ''' </summary>
        Private _SQLInsertString As String = ""
        ''' <summary>
        ''' Cache for SQLSelectString; cleared by the filter handler and rebuilt lazily.
        ''' </summary>
        Private _SQLSelectString As String = ""
        ''' <summary>
        ''' Cache for SQLUpdateString, holding the statement without its where clause.
        ''' </summary>
        Private _SQLUpdateString As String = ""

#Region "Public Static"
        ''' <summary>
        ''' Maps entity property names (keys) to database column names (values). Keys also serve as
        ''' SQL parameter names and as the suffix of select aliases. In the shown entries both sides
        ''' are identical, but the builders treat them separately, so a renamed column only needs
        ''' its value changed here. Adding a column means adding an entry here, a read block in
        ''' CreateEntityFromDataReader and a line in CreateParamsDictFromEntity, because those two
        ''' lists are written out by hand and not derived from this map.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Generic.Dictionary(Of String, String)
            Get
                ' Lazy creation: the dictionary is filled only while the backing field is still
                ' Nothing, so later reads return the same shared instance.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Generic.Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("Arbeitsminuten", "Arbeitsminuten")
                        .Add("BereichBis", "BereichBis")
                        .Add("BereichVon", "BereichVon")
                        .Add("Bezeichnung", "Bezeichnung")
                        .Add("BildDruck", "BildDruck")
                        .Add("BildPfad", "BildPfad")
                        ' Keys with letters such as ß or ü must match the entity property, the
                        ' column and the select alias character for character, because every
                        ' lookup here is an exact string comparison.
                        .Add("BildPfadAufmaßBer", "BildPfadAufmaßBer")
                        .Add("EHPreis", "EHPreis")
                        .Add("Festpreis", "Festpreis")
                        .Add("FremdKosten", "FremdKosten")
                        .Add("FremdGemeinkostenSatz", "FremdGemeinkostenSatz")
                        .Add("FremdGewinnSatz", "FremdGewinnSatz")
                        .Add("Fremdgruppe", "Fremdgruppe")
                        .Add("GewinnVerrechnungstyp", "GewinnVerrechnungstyp")
                        .Add("HauptpositionsArt", "HauptpositionsArt")
                        .Add("Herkunft", "Herkunft")
                        .Add("IstMenge", "IstMenge")
                        .Add("IstMengenText", "IstMengenText")
                        .Add("LfdNr", "LfdNr")
                        .Add("LohnBezahlt", "LohnBezahlt")
                        .Add("LohnGemeinkostenSatz", "LohnGemeinkostenSatz")
                        .Add("LohnGewinnSatz", "LohnGewinnSatz")
                        .Add("Lohngruppe", "Lohngruppe")
                        .Add("Lohnminuten", "Lohnminuten")
                        .Add("LohnminutenFertigung", "LohnminutenFertigung")
                        .Add("Lohnwert", "Lohnwert")
                        .Add("MaterialGemeinkostenSatz", "MaterialGemeinkostenSatz")
                        .Add("MaterialGewinnSatz", "MaterialGewinnSatz")
                        .Add("Materialgruppe", "Materialgruppe")
                        .Add("MaterialKosten", "MaterialKosten")
                        .Add("Materialwert", "Materialwert")
                        .Add("Mengeneinheit", "Mengeneinheit")
                        .Add("Nachtragstyp", "Nachtragstyp")
                        .Add("Nr", "Nr")
                        .Add("NrStamm", "NrStamm")
                        .Add("PosArt", "PosArt")
                        .Add("PosNr", "PosNr")
                        .Add("PrjNr", "PrjNr")
                        .Add("Projspez", "Projspez")
                        .Add("Rabatt", "Rabatt")
                        ' RecordNr is mapped so selects can read it, but the insert and update
                        ' builders strip it, because it serves as the row key in where clauses.
                        .Add("RecordNr", "RecordNr")
                        .Add("Schluessel", "Schluessel")
                        .Add("SollMenge", "SollMenge")
                        .Add("Text", "Text")
                        .Add("UnterArt", "UnterArt")
                        .Add("ZuAbschlagArt", "ZuAbschlagArt")
                        .Add("ZuAbschlagAufWas", "ZuAbschlagAufWas")
                        .Add("ZuAbschlagBetrag", "ZuAbschlagBetrag")
                        .Add("ZuAbschlagFestpreis", "ZuAbschlagFestpreis")
                        .Add("ZuAbschlagFestpreisSatz", "ZuAbschlagFestpreisSatz")
                        .Add("ZuAbschlagFremdSatz", "ZuAbschlagFremdSatz")
                        .Add("ZuAbschlagLohnSatz", "ZuAbschlagLohnSatz")
                        .Add("ZuAbschlagMaterialSatz", "ZuAbschlagMaterialSatz")
                        .Add("ZuAbschlagProzBetr", "ZuAbschlagProzBetr")
                        .Add("ZuAbschlagBerücksichtigen", "ZuAbschlagBerücksichtigen")
                        .Add("SchaetzArbZeitMann", "SchaetzArbZeitMann")
                        .Add("SchaetzArbZeitTage", "SchaetzArbZeitTage")
                        .Add("SchaetzArbZeitStunden", "SchaetzArbZeitStunden")
                        .Add("Intervall", "Intervall")
                        .Add("LieferantenNr", "LieferantenNr")
                        .Add("VerschnittBezeichnung", "VerschnittBezeichnung")
                        .Add("VerschnittAufMenge", "VerschnittAufMenge")
                        .Add("Collapse", "Collapse")
                        .Add("Preiseinheit", "Preiseinheit")
                        .Add("Variante", "Variante")
                        .Add("NettoMenge", "NettoMenge")
                        .Add("Reserve", "Reserve")
                        .Add("SubunternehmerNr", "SubunternehmerNr")
                        .Add("Bauphase", "Bauphase")
                        .Add("BauphaseBez", "BauphaseBez")
                        .Add("NrStammLeist", "NrStammLeist")
                        .Add("Fertigstellungsgrad", "Fertigstellungsgrad")
                        .Add("Rapport", "Rapport")
                        .Add("DatumVon", "DatumVon")
                        .Add("DatumBis", "DatumBis")
                        .Add("Bemerkung", "Bemerkung")
                        ' The audit columns are ordinary mapped columns: the repository writes
                        ' whatever values the entity carries and does not fill them in itself.
                        .Add("BearbeitetAm", "BearbeitetAm")
                        .Add("ErstelltAm", "ErstelltAm")
                        .Add("BearbeitetVon", "BearbeitetVon")
                        .Add("ErstelltVon", "ErstelltVon")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        ''' <summary>
        ''' Backing field for DBColumnMapping; Nothing until the getter first runs.
        ''' </summary>
        Private Shared _DBColumnMapping As Generic.Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Logical database name passed to every DataAccess call and used, together with TableName,
        ''' to resolve the physical table and to build TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Projek"
            End Get
        End Property

        'Es wird immer ein Alias erzeugt, da es Schemas wie "Order" gibt, welches ein reserviertes SQL-Wort ist, während ein Schema "Orders" als Alias braucht, da hier mit dem ersten Buchstaben alleine Aliase doppelt und somit nicht eindeutig sind.
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Takes up to six characters of each name: Left("Projek", 6) is "Projek" and
                ' Left("Position2", 6) is "Positi", giving the alias "ProjekPositi". The alias
                ' prefixes every column in the select list and in every where clause built here.
                ' CreateEntityFromDataReader looks columns up under the same prefix, so these
                ' places must stay in step.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Table name combined with DBName by DA.GetTableName for the from, insert, update and
        ''' delete statements; only its first six characters enter TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Position2"
            End Get
        End Property
#End Region

#Region "Private"

        ''' <summary>
        ''' Accessor for the injected DataAccess used by all SQL execution in the class.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' Rebuilds only when the cache is empty, which is at first use and after every
                ' PropertiesFilter change.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim lsbSQL As New StringBuilder
                    Dim ldicColumns As New Generic.Dictionary(Of String, String)

                    For Each lkvpColumn In DBColumnMapping
                        ' An empty filter selects every mapped column. Otherwise only keys listed
                        ' in the filter pass, so duplicate or unknown filter entries add nothing.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvpColumn.Key) Then
                            ldicColumns.Add(lkvpColumn.Key, lkvpColumn.Value)
                        End If
                    Next

                    ' RecordNr is never written by an insert, even when the filter names it.
                    ' Dictionary.Remove on a missing key just returns False, so a filter without
                    ' RecordNr needs no special case.
                    ldicColumns.Remove("RecordNr")

                    ' Values and Keys of one dictionary enumerate in matching order, so the n-th
                    ' column name lines up with the n-th parameter name in the statement.
                    Dim lliColumnNames As List(Of String) = ldicColumns.Values.ToList
                    Dim lliParamNames As List(Of String) = ldicColumns.Keys.ToList

                    lsbSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' Column names are wrapped in square brackets, like every other column
                    ' reference built in this class, so keyword-like names and names with umlauts
                    ' are taken literally.
                    lsbSQL.Append(" ([" & String.Join("], [", lliColumnNames) & "])")
                    ' Parameter names are the mapping keys prefixed with @, which are exactly the
                    ' keys produced by CreateParamsDictFromEntity.
                    lsbSQL.Append(" values (@" & String.Join(", @", lliParamNames) & ")")

                    ' Stored so later inserts reuse the text until PropertiesFilter changes again.
                    _SQLInsertString = lsbSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Builds and caches the select part used by GetList, without a where clause. Each column
        ''' is read through the table alias and renamed to alias plus key, for example
        ''' ProjekPositi.[Text] as [ProjekPositiText], which is exactly the name
        ''' CreateEntityFromDataReader searches for. Unlike insert and update, RecordNr is kept, so
        ''' read entities carry their key whenever the filter allows it.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim lsbSQL As New StringBuilder
                    Dim ldicColumns As New Generic.Dictionary(Of String, String)

                    ' Same filter rule as the insert builder, but nothing is removed afterwards.
                    For Each lkvpColumn In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvpColumn.Key) Then
                            ldicColumns.Add(lkvpColumn.Key, lkvpColumn.Value)
                        End If
                    Next

                    lsbSQL.Append("select ")
                    ' Each entry appends "alias.[column] as [aliaskey], "; the comma and space
                    ' after the last entry are cut off below.
                    For Each lkvpColumn In ldicColumns
                        lsbSQL.Append(TableAlias & ".[" & lkvpColumn.Value & "] as [" & TableAlias & lkvpColumn.Key & "], ")
                    Next
                    ' Removes the final ", ", which presumes at least one column was appended by
                    ' the loop.
                    lsbSQL.Remove(lsbSQL.Length - 2, 2)
                    ' The from clause declares the same alias used in the select list, so where
                    ' clauses appended by callers must refer to columns as alias.[column].
                    lsbSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = lsbSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim lsbSQL As New StringBuilder
                    Dim ldicColumns As New Generic.Dictionary(Of String, String)

                    For Each lkvpColumn In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(lkvpColumn.Key) Then
                            ldicColumns.Add(lkvpColumn.Key, lkvpColumn.Value)
                        End If
                    Next

                    ' RecordNr identifies the row and is never part of the set list, whatever the
                    ' filter says.
                    ldicColumns.Remove("RecordNr")

                    ' The table is named through DA.GetTableName without the alias used by
                    ' selects.
                    lsbSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each lkvpColumn In ldicColumns
                        ' Produces [column]=@key pairs such as [Rabatt]=@Rabatt, each followed by
                        ' a comma and space.
                        lsbSQL.Append("[" & lkvpColumn.Value & "]=@" & lkvpColumn.Key & ", ")
                    Next
                    ' Cuts the trailing ", " of the last assignment, which presumes at least one
                    ' column other than RecordNr passed the filter.
                    lsbSQL.Remove(lsbSQL.Length - 2, 2)

                    _SQLUpdateString = lsbSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Handler for any change to PropertiesFilter. It only clears the three caches; the strings
        ''' are rebuilt lazily from the new filter the next time a getter reads them, so the filter
        ''' can be changed between calls without further steps.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Stores the DataAccess and subscribes the cache-clearing handler to PropertiesFilter.
        ''' Removing the handler before adding it keeps exactly one subscription, so each filter
        ''' change clears the caches once.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            _DA = pDA

            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub
#End Region

#Region "Internal Statics"
        ''' <summary>
        ''' Row callback for DA.DBSelect that turns one reader row into a ProjektPosition. For each
        ''' entity property it looks up the column named TableAlias plus the property name, for
        ''' example ProjekPositiRabatt. It then copies the value through the DataAccess converter
        ''' that matches the property type: CDbl, CInt, CStr, CBool or CDate. It is Shared and reads
        ''' only from the reader, so it serves any query that uses this alias scheme.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ProjektPosition
            ' Collects the reader's column names once per row in ordinal order, so IndexOf on this
            ' list yields the ordinal to pass to pDataReader.Item. The match is exact and
            ' case-sensitive.
            Dim lliReaderColumns As List(Of String) = (From liCounter In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(liCounter)).ToList
            Dim lintReaderColumnIndex As Int32

            ' Fresh entity; only properties whose aliased column is present in the reader are
            ' assigned.
            Dim lclsProjektPosition As New ProjektPosition
            With lclsProjektPosition
                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Arbeitsminuten")

                ' A negative index means the select did not include this column, for example
                ' because PropertiesFilter left it out, so the property keeps its initial value.
                If lintReaderColumnIndex >= 0 Then
                    ' Each value is read by ordinal and passed to a DataAccess converter, which
                    ' also receives DBNull.Value when the column is NULL in this row.
                    .Arbeitsminuten = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BereichBis")

                If lintReaderColumnIndex >= 0 Then
                    .BereichBis = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BereichVon")

                If lintReaderColumnIndex >= 0 Then
                    .BereichVon = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Bezeichnung")

                If lintReaderColumnIndex >= 0 Then
                    .Bezeichnung = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BildDruck")

                If lintReaderColumnIndex >= 0 Then
                    .BildDruck = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BildPfad")

                If lintReaderColumnIndex >= 0 Then
                    .BildPfad = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BildPfadAufmaßBer")

                If lintReaderColumnIndex >= 0 Then
                    .BildPfadAufmaßBer = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "EHPreis")

                If lintReaderColumnIndex >= 0 Then
                    .EHPreis = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Festpreis")

                If lintReaderColumnIndex >= 0 Then
                    .Festpreis = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "FremdKosten")

                If lintReaderColumnIndex >= 0 Then
                    .FremdKosten = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "FremdGemeinkostenSatz")

                If lintReaderColumnIndex >= 0 Then
                    .FremdGemeinkostenSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "FremdGewinnSatz")

                If lintReaderColumnIndex >= 0 Then
                    .FremdGewinnSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Fremdgruppe")

                If lintReaderColumnIndex >= 0 Then
                    .Fremdgruppe = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "GewinnVerrechnungstyp")

                If lintReaderColumnIndex >= 0 Then
                    .GewinnVerrechnungstyp = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "HauptpositionsArt")

                If lintReaderColumnIndex >= 0 Then
                    .HauptpositionsArt = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Herkunft")

                If lintReaderColumnIndex >= 0 Then
                    .Herkunft = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "IstMenge")

                If lintReaderColumnIndex >= 0 Then
                    .IstMenge = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "IstMengenText")

                If lintReaderColumnIndex >= 0 Then
                    .IstMengenText = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "LfdNr")

                If lintReaderColumnIndex >= 0 Then
                    .LfdNr = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "LohnBezahlt")

                If lintReaderColumnIndex >= 0 Then
                    .LohnBezahlt = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "LohnGemeinkostenSatz")

                If lintReaderColumnIndex >= 0 Then
                    .LohnGemeinkostenSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "LohnGewinnSatz")

                If lintReaderColumnIndex >= 0 Then
                    .LohnGewinnSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Lohngruppe")

                If lintReaderColumnIndex >= 0 Then
                    .Lohngruppe = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Lohnminuten")

                If lintReaderColumnIndex >= 0 Then
                    .Lohnminuten = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "LohnminutenFertigung")

                If lintReaderColumnIndex >= 0 Then
                    .LohnminutenFertigung = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Lohnwert")

                If lintReaderColumnIndex >= 0 Then
                    .Lohnwert = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "MaterialGemeinkostenSatz")

                If lintReaderColumnIndex >= 0 Then
                    .MaterialGemeinkostenSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "MaterialGewinnSatz")

                If lintReaderColumnIndex >= 0 Then
                    .MaterialGewinnSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Materialgruppe")

                If lintReaderColumnIndex >= 0 Then
                    .Materialgruppe = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "MaterialKosten")

                If lintReaderColumnIndex >= 0 Then
                    .MaterialKosten = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Materialwert")

                If lintReaderColumnIndex >= 0 Then
                    .Materialwert = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Mengeneinheit")

                If lintReaderColumnIndex >= 0 Then
                    .Mengeneinheit = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Nachtragstyp")

                If lintReaderColumnIndex >= 0 Then
                    .Nachtragstyp = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Nr")

                If lintReaderColumnIndex >= 0 Then
                    .Nr = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "NrStamm")

                If lintReaderColumnIndex >= 0 Then
                    .NrStamm = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "PosArt")

                If lintReaderColumnIndex >= 0 Then
                    .PosArt = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "PosNr")

                If lintReaderColumnIndex >= 0 Then
                    .PosNr = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "PrjNr")

                If lintReaderColumnIndex >= 0 Then
                    .PrjNr = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Projspez")

                If lintReaderColumnIndex >= 0 Then
                    .Projspez = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Rabatt")

                If lintReaderColumnIndex >= 0 Then
                    .Rabatt = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "RecordNr")

                If lintReaderColumnIndex >= 0 Then
                    ' RecordNr is read like any other column and is present only when the select
                    ' kept it; a filter without RecordNr leaves it unset.
                    .RecordNr = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Schluessel")

                If lintReaderColumnIndex >= 0 Then
                    .Schluessel = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "SollMenge")

                If lintReaderColumnIndex >= 0 Then
                    .SollMenge = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Text")

                If lintReaderColumnIndex >= 0 Then
                    .Text = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "UnterArt")

                If lintReaderColumnIndex >= 0 Then
                    .UnterArt = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagArt")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagArt = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagAufWas")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagAufWas = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagBetrag")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagBetrag = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagFestpreis")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagFestpreis = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagFestpreisSatz")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagFestpreisSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagFremdSatz")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagFremdSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagLohnSatz")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagLohnSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagMaterialSatz")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagMaterialSatz = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagProzBetr")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagProzBetr = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ZuAbschlagBerücksichtigen")

                If lintReaderColumnIndex >= 0 Then
                    .ZuAbschlagBerücksichtigen = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "SchaetzArbZeitMann")

                If lintReaderColumnIndex >= 0 Then
                    .SchaetzArbZeitMann = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "SchaetzArbZeitTage")

                If lintReaderColumnIndex >= 0 Then
                    .SchaetzArbZeitTage = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "SchaetzArbZeitStunden")

                If lintReaderColumnIndex >= 0 Then
                    .SchaetzArbZeitStunden = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Intervall")

                If lintReaderColumnIndex >= 0 Then
                    .Intervall = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "LieferantenNr")

                If lintReaderColumnIndex >= 0 Then
                    .LieferantenNr = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "VerschnittBezeichnung")

                If lintReaderColumnIndex >= 0 Then
                    .VerschnittBezeichnung = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "VerschnittAufMenge")

                If lintReaderColumnIndex >= 0 Then
                    .VerschnittAufMenge = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Collapse")

                If lintReaderColumnIndex >= 0 Then
                    .Collapse = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Preiseinheit")

                If lintReaderColumnIndex >= 0 Then
                    .Preiseinheit = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Variante")

                If lintReaderColumnIndex >= 0 Then
                    .Variante = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "NettoMenge")

                If lintReaderColumnIndex >= 0 Then
                    .NettoMenge = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Reserve")

                If lintReaderColumnIndex >= 0 Then
                    .Reserve = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "SubunternehmerNr")

                If lintReaderColumnIndex >= 0 Then
                    .SubunternehmerNr = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Bauphase")

                If lintReaderColumnIndex >= 0 Then
                    .Bauphase = DataAccess.CInt(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BauphaseBez")

                If lintReaderColumnIndex >= 0 Then
                    .BauphaseBez = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "NrStammLeist")

                If lintReaderColumnIndex >= 0 Then
                    .NrStammLeist = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Fertigstellungsgrad")

                If lintReaderColumnIndex >= 0 Then
                    .Fertigstellungsgrad = DataAccess.CDbl(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Rapport")

                If lintReaderColumnIndex >= 0 Then
                    .Rapport = DataAccess.CBool(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "DatumVon")

                If lintReaderColumnIndex >= 0 Then
                    ' Date columns go through DataAccess.CDate; the same found-or-skip rule
                    ' applies as for every other property.
                    .DatumVon = DataAccess.CDate(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "DatumBis")

                If lintReaderColumnIndex >= 0 Then
                    .DatumBis = DataAccess.CDate(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "Bemerkung")

                If lintReaderColumnIndex >= 0 Then
                    .Bemerkung = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BearbeitetAm")

                If lintReaderColumnIndex >= 0 Then
                    .BearbeitetAm = DataAccess.CDate(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ErstelltAm")

                If lintReaderColumnIndex >= 0 Then
                    .ErstelltAm = DataAccess.CDate(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "BearbeitetVon")

                If lintReaderColumnIndex >= 0 Then
                    .BearbeitetVon = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If

                lintReaderColumnIndex = lliReaderColumns.IndexOf(TableAlias & "ErstelltVon")

                If lintReaderColumnIndex >= 0 Then
                    .ErstelltVon = DataAccess.CStr(pDataReader.Item(lintReaderColumnIndex))
                End If
            End With

            ' Returned even when no aliased column matched, in which case no value was copied onto
            ' the new entity.
            Return lclsProjektPosition
        End Function
#End Region

#Region "Helper-Funktions"
        ''' <summary>
        ''' Builds the parameter dictionary for insert and update, one entry per entity property
        ''' that passes the same filter test as the SQL builders. Each entry is keyed by the
        ''' DBColumnMapping key that follows @ in the statements. Because the filter check is
        ''' identical, the parameters match the placeholders, except for RecordNr: it is added when
        ''' the filter allows, and Insert and Update remove it and handle it themselves.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As ProjektPosition) As Generic.Dictionary(Of String, Object)
            Dim lDictParams As New Generic.Dictionary(Of String, Object)

            With lDictParams
                ' Each line repeats the rule "empty filter or named in filter". A key listed in
                ' DBColumnMapping but absent here would produce a placeholder with no parameter,
                ' so this list must name every mapping key.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Arbeitsminuten") Then .Add("Arbeitsminuten", pEntity.Arbeitsminuten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BereichBis") Then .Add("BereichBis", pEntity.BereichBis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BereichVon") Then .Add("BereichVon", pEntity.BereichVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then .Add("Bezeichnung", pEntity.Bezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildDruck") Then .Add("BildDruck", pEntity.BildDruck)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildPfad") Then .Add("BildPfad", pEntity.BildPfad)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildPfadAufmaßBer") Then .Add("BildPfadAufmaßBer", pEntity.BildPfadAufmaßBer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EHPreis") Then .Add("EHPreis", pEntity.EHPreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Festpreis") Then .Add("Festpreis", pEntity.Festpreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FremdKosten") Then .Add("FremdKosten", pEntity.FremdKosten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FremdGemeinkostenSatz") Then .Add("FremdGemeinkostenSatz", pEntity.FremdGemeinkostenSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FremdGewinnSatz") Then .Add("FremdGewinnSatz", pEntity.FremdGewinnSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fremdgruppe") Then .Add("Fremdgruppe", pEntity.Fremdgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewinnVerrechnungstyp") Then .Add("GewinnVerrechnungstyp", pEntity.GewinnVerrechnungstyp)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HauptpositionsArt") Then .Add("HauptpositionsArt", pEntity.HauptpositionsArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Herkunft") Then .Add("Herkunft", pEntity.Herkunft)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstMenge") Then .Add("IstMenge", pEntity.IstMenge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstMengenText") Then .Add("IstMengenText", pEntity.IstMengenText)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LfdNr") Then .Add("LfdNr", pEntity.LfdNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnBezahlt") Then .Add("LohnBezahlt", pEntity.LohnBezahlt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnGemeinkostenSatz") Then .Add("LohnGemeinkostenSatz", pEntity.LohnGemeinkostenSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnGewinnSatz") Then .Add("LohnGewinnSatz", pEntity.LohnGewinnSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then .Add("Lohngruppe", pEntity.Lohngruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnminuten") Then .Add("Lohnminuten", pEntity.Lohnminuten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnminutenFertigung") Then .Add("LohnminutenFertigung", pEntity.LohnminutenFertigung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnwert") Then .Add("Lohnwert", pEntity.Lohnwert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MaterialGemeinkostenSatz") Then .Add("MaterialGemeinkostenSatz", pEntity.MaterialGemeinkostenSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MaterialGewinnSatz") Then .Add("MaterialGewinnSatz", pEntity.MaterialGewinnSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialgruppe") Then .Add("Materialgruppe", pEntity.Materialgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MaterialKosten") Then .Add("MaterialKosten", pEntity.MaterialKosten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialwert") Then .Add("Materialwert", pEntity.Materialwert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mengeneinheit") Then .Add("Mengeneinheit", pEntity.Mengeneinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nachtragstyp") Then .Add("Nachtragstyp", pEntity.Nachtragstyp)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nr") Then .Add("Nr", pEntity.Nr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NrStamm") Then .Add("NrStamm", pEntity.NrStamm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosArt") Then .Add("PosArt", pEntity.PosArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNr") Then .Add("PosNr", pEntity.PosNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projspez") Then .Add("Projspez", pEntity.Projspez)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then .Add("Rabatt", pEntity.Rabatt)
                ' RecordNr is added like the rest; both callers strip it again so it never reaches
                ' an insert column list or a set list.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Schluessel") Then .Add("Schluessel", pEntity.Schluessel)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SollMenge") Then .Add("SollMenge", pEntity.SollMenge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Text") Then .Add("Text", pEntity.Text)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UnterArt") Then .Add("UnterArt", pEntity.UnterArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagArt") Then .Add("ZuAbschlagArt", pEntity.ZuAbschlagArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagAufWas") Then .Add("ZuAbschlagAufWas", pEntity.ZuAbschlagAufWas)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagBetrag") Then .Add("ZuAbschlagBetrag", pEntity.ZuAbschlagBetrag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagFestpreis") Then .Add("ZuAbschlagFestpreis", pEntity.ZuAbschlagFestpreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagFestpreisSatz") Then .Add("ZuAbschlagFestpreisSatz", pEntity.ZuAbschlagFestpreisSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagFremdSatz") Then .Add("ZuAbschlagFremdSatz", pEntity.ZuAbschlagFremdSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagLohnSatz") Then .Add("ZuAbschlagLohnSatz", pEntity.ZuAbschlagLohnSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagMaterialSatz") Then .Add("ZuAbschlagMaterialSatz", pEntity.ZuAbschlagMaterialSatz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagProzBetr") Then .Add("ZuAbschlagProzBetr", pEntity.ZuAbschlagProzBetr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagBerücksichtigen") Then .Add("ZuAbschlagBerücksichtigen", pEntity.ZuAbschlagBerücksichtigen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchaetzArbZeitMann") Then .Add("SchaetzArbZeitMann", pEntity.SchaetzArbZeitMann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchaetzArbZeitTage") Then .Add("SchaetzArbZeitTage", pEntity.SchaetzArbZeitTage)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchaetzArbZeitStunden") Then .Add("SchaetzArbZeitStunden", pEntity.SchaetzArbZeitStunden)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Intervall") Then .Add("Intervall", pEntity.Intervall)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantenNr") Then .Add("LieferantenNr", pEntity.LieferantenNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VerschnittBezeichnung") Then .Add("VerschnittBezeichnung", pEntity.VerschnittBezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VerschnittAufMenge") Then .Add("VerschnittAufMenge", pEntity.VerschnittAufMenge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Collapse") Then .Add("Collapse", pEntity.Collapse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preiseinheit") Then .Add("Preiseinheit", pEntity.Preiseinheit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Variante") Then .Add("Variante", pEntity.Variante)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NettoMenge") Then .Add("NettoMenge", pEntity.NettoMenge)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reserve") Then .Add("Reserve", pEntity.Reserve)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SubunternehmerNr") Then .Add("SubunternehmerNr", pEntity.SubunternehmerNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bauphase") Then .Add("Bauphase", pEntity.Bauphase)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BauphaseBez") Then .Add("BauphaseBez", pEntity.BauphaseBez)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NrStammLeist") Then .Add("NrStammLeist", pEntity.NrStammLeist)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fertigstellungsgrad") Then .Add("Fertigstellungsgrad", pEntity.Fertigstellungsgrad)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rapport") Then .Add("Rapport", pEntity.Rapport)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumVon") Then .Add("DatumVon", pEntity.DatumVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumBis") Then .Add("DatumBis", pEntity.DatumBis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then .Add("BearbeitetAm", pEntity.BearbeitetAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltAm") Then .Add("ErstelltAm", pEntity.ErstelltAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then .Add("BearbeitetVon", pEntity.BearbeitetVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltVon") Then .Add("ErstelltVon", pEntity.ErstelltVon)
            End With

            ' A new dictionary is built on every call, so callers can remove or add entries
            ' without affecting later calls.
            Return lDictParams
        End Function

#End Region

#Region "Publics"
        ''' <summary>
        ''' Deletes one position and all Arbeitsfortschritt rows that belong to it, reporting
        ''' problems through prefstrErrMsg. It reads the position to learn its PrjNr, Schluessel and
        ''' Variante and loads the matching progress records. Then, inside one transaction scope, it
        ''' deletes each progress record and finally the position row. A non-empty error message
        ''' from any step ends the method at once.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Int32, ByRef prefstrErrMsg As String)
            ' Cleared first, so an empty message after the call means every step succeeded.
            prefstrErrMsg = ""


            Try
                ' A separate repository instance with its own filter is used, so this instance's
                ' PropertiesFilter and cached SQL stay unchanged while the lookup reads only the
                ' columns needed below.
                Dim lrepoPosition As New ProjektPositionRepository(DA)
                ' RecordNr, PrjNr, Schluessel and Variante are the only columns Delete uses; the
                ' last three identify the dependent progress records.
                lrepoPosition.PropertiesFilter.Add("RecordNr")
                lrepoPosition.PropertiesFilter.Add("PrjNr")
                lrepoPosition.PropertiesFilter.Add("Schluessel")
                lrepoPosition.PropertiesFilter.Add("Variante")
                ' If no row has this RecordNr, GetByRecordNr returns Nothing with an empty
                ' message. The first member access on lclsPosition below then throws, and the
                ' Catch block turns that into the error message before anything has been deleted.
                Dim lclsPosition As ProjektPosition = lrepoPosition.GetByRecordNr(pintRecordNr, prefstrErrMsg)
                ' Stops before touching any data if reading the position failed.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                Else
                    'Alle dem Projekt zugehörigen Arbeitsfortschritte lesen
                    Dim ArbeitsfortschrittRepo As New ArbeitsfortschrittRepository(DA)
                    ' Only each progress record's RecordNr is needed, because they are deleted one
                    ' by one by key.
                    ArbeitsfortschrittRepo.PropertiesFilter.Add("RecordNr")
                    ' Progress records are matched on the position's PrjNr, Variante and
                    ' Schluessel and are read before the transaction scope is opened.
                    Dim lliArbeitsfortschritt = ArbeitsfortschrittRepo.GetListByPosColumns(lclsPosition.PrjNr, lclsPosition.Variante, lclsPosition.Schluessel, prefstrErrMsg)
                    ' A failed lookup ends the method before the scope exists, so nothing has been
                    ' changed.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Exit Sub
                    End If

                    ' Every delete below runs inside this scope, and scope.Complete is reached
                    ' only after all of them succeed. Leaving the Using block early through Exit
                    ' Sub or an exception disposes the scope without Complete having been called,
                    ' which is how a transaction scope marks its work as not to be committed.
                    Using scope = TransactionScopeFactory.CreateScope()

                        'Alle dem Projekt zugehörigen Arbeitsfortschritte löschen
                        For Each item In lliArbeitsfortschritt
                            ' Progress records are removed before the position, each through its
                            ' own repository; every call overwrites prefstrErrMsg, which is
                            ' checked right after.
                            ArbeitsfortschrittRepo.Delete(item.RecordNr, prefstrErrMsg)
                            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                                Exit Sub
                            End If
                        Next

                        'Position selbst löschen
                        Dim lstrDeleteSQL As String = "delete from " & DA.GetTableName(DBName, ProjektPositionRepository.TableName) & " where [RecordNr] = @RecordNr"

                        ' The position is deleted by the RecordNr argument itself, the same value
                        ' used to read it above.
                        Dim lParamDict = New Generic.Dictionary(Of String, Object) From {
                         {"RecordNr", pintRecordNr}
                     }

                        ' The delete names the table directly without the alias, so its where
                        ' clause refers to [RecordNr] unqualified.
                        DA.DBNonQuery(DBName, lstrDeleteSQL, lParamDict)

                        ' Marks the scope complete only after both the progress records and the
                        ' position row are gone.
                        scope.Complete()

                    End Using
                End If

            Catch ex As Exception
                ' Any exception, including one raised while the scope is disposed, is reported
                ' through the error string instead of propagating.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the position with the given RecordNr, or Nothing when no row matches or when
        ''' reading fails. The two Nothing cases differ only in whether prefstrErrMsg is empty. The
        ''' where clause uses the table alias because it is appended to the aliased select.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Int32, ByRef prefstrErrMsg As String) As ProjektPosition
            GetByRecordNr = Nothing
            prefstrErrMsg = ""

            Try
                Dim lstrAddSQL As String

                ' For RecordNr 42 the full query ends in where ProjekPositi.[RecordNr] =
                ' @RecordNr, with 42 supplied as the RecordNr parameter.
                lstrAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"

                Dim lParamDict = New Generic.Dictionary(Of String, Object) From {
                    {"RecordNr", pintRecordNr}
                }

                Dim lliProjektPositions As List(Of ProjektPosition)
                ' GetList catches its own errors and then returns an empty list, so Count below
                ' still works after a failure.
                lliProjektPositions = GetList(lstrAddSQL, lParamDict, prefstrErrMsg)

                ' If several rows match, only the first one returned is used; no order by is
                ' applied.
                If lliProjektPositions.Count > 0 Then
                    GetByRecordNr = lliProjektPositions(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Finds the position identified by project number, key and variant, returning the first
        ''' match or Nothing. Each criterion treats an empty argument as also matching NULL in the
        ''' database: an empty or Nothing PrjNr or Schluessel, or a Variante of 0, extends that
        ''' condition with "or ... is null".
        ''' </summary>
        Public Function GetByUniqueColumns(pstrPrjNr As String, pstrSchluessel As String, pintVariante As Int32, ByRef prefstrErrMsg As String) As ProjektPosition
            GetByUniqueColumns = Nothing
            prefstrErrMsg = ""

            Try
                Dim lstrAddSQL As String

                ' With pstrPrjNr empty this produces (ProjekPositi.[PrjNr] = @PrjNr or
                ' ProjekPositi.[PrjNr] is null); with a value such as P1 it produces only
                ' (ProjekPositi.[PrjNr] = @PrjNr). The parentheses keep each "or" inside its own
                ' condition when the three conditions are joined with "and".
                lstrAddSQL = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
                lstrAddSQL &= " and (" & TableAlias & ".[Schluessel] = @Schluessel" & If(String.IsNullOrEmpty(pstrSchluessel), " or " & TableAlias & ".[Schluessel] is null)", ")")
                ' A Variante of 0 is treated like a missing variant: rows holding 0 or NULL in
                ' Variante both match.
                lstrAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")

                ' All three parameters are passed even in the NULL-matching case, because the
                ' equality test stays in each condition alongside "is null".
                Dim lParamDict = New Generic.Dictionary(Of String, Object) From {
                    {"PrjNr", pstrPrjNr},
                    {"Schluessel", pstrSchluessel},
                    {"Variante", pintVariante}
                }

                Dim lliProjektPositions As List(Of ProjektPosition)
                ' Errors inside GetList arrive here as an empty list plus a message, so the method
                ' then returns Nothing with that message.
                lliProjektPositions = GetList(lstrAddSQL, lParamDict, prefstrErrMsg)

                If lliProjektPositions.Count > 0 Then
                    GetByUniqueColumns = lliProjektPositions(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Core read path for all queries. It appends the caller's where clause, which may be
        ''' empty, to the cached select and runs it through DA.DBSelect with
        ''' CreateEntityFromDataReader as the row factory. On any exception it returns the empty
        ''' list created at the start together with the message, never Nothing.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Generic.Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ProjektPosition)
            GetList = New List(Of ProjektPosition)
            prefstrErrMsg = ""

            Try
                ' A space separates the from clause and the extra SQL; pstrAddSQL must refer to
                ' columns through TableAlias.
                Dim lstrSelectString As String = SQLSelectString & " " & pstrAddSQL

                ' OfType keeps only ProjektPosition results and drops Nothing entries before the
                ' list is built.
                GetList = DA.DBSelect(DBName, lstrSelectString, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of ProjektPosition).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Function

        ''' <summary>
        ''' Returns every row of the table, reading only the columns the current filter allows; no
        ''' where clause and no parameters are passed.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ProjektPosition)
            GetList = GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Returns all positions of one project; an empty or Nothing project number also matches
        ''' rows whose PrjNr is NULL, as in GetByUniqueColumns. When the query fails, GetList
        ''' supplies an empty list and the message.
        ''' </summary>
        Public Function GetListByPrjNr(pstrPrjNr As String, ByRef prefstrErrMsg As String) As List(Of ProjektPosition)
            prefstrErrMsg = ""
            Try
                Dim lstrAddSQL As String
                ' Same PrjNr condition as in GetByUniqueColumns, including the NULL-matching
                ' extension for an empty argument.
                lstrAddSQL = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")

                Dim lParamDict = New Generic.Dictionary(Of String, Object) From {
                    {"PrjNr", pstrPrjNr}
                }

                GetListByPrjNr = GetList(lstrAddSQL, lParamDict, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                ' This path yields Nothing rather than an empty list, so callers should check
                ' prefstrErrMsg before using the result.
                GetListByPrjNr = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Like GetListByPrjNr with an additional variant condition, where a Variante of 0 also
        ''' matches NULL.
        ''' </summary>
        Public Function GetListByPrjNrVariante(pstrPrjNr As String, pintVariante As Int32, ByRef prefstrErrMsg As String) As List(Of ProjektPosition)
            prefstrErrMsg = ""
            Try
                Dim lstrAddSQL As String
                lstrAddSQL = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
                ' The "and" joins two parenthesised conditions, so the "or ... is null" parts
                ' cannot widen the other criterion.
                lstrAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")

                Dim lParamDict = New Generic.Dictionary(Of String, Object) From {
                    {"PrjNr", pstrPrjNr},
                    {"Variante", pintVariante}
                }

                GetListByPrjNrVariante = GetList(lstrAddSQL, lParamDict, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                ' As in GetListByPrjNr, only an exception escaping to this Catch makes the result
                ' Nothing.
                GetListByPrjNrVariante = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Inserts one new row from the entity using the cached insert statement, whose columns
        ''' follow PropertiesFilter. The key is not written, and the entity's RecordNr is not
        ''' changed after the insert.
        ''' </summary>
        Public Sub Insert(pEntity As ProjektPosition, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Reading the property builds the statement on first use or after a filter change.
                Dim lstrInsertString As String = SQLInsertString
                ' Parameters come from the same filter as the statement, so their names match the
                ' placeholders; RecordNr is the one entry the statement has no placeholder for.
                Dim lParamDict As Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                lParamDict.Remove("RecordNr") 'Eigenen Autowert rausnehmen

                ' The insert runs as a non-query against DBName; any failure lands in the Catch
                ' below.
                DA.DBNonQuery(DBName, lstrInsertString, lParamDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Funktion zum Speichern eines der Tabelle Position2 zugeordneten Entity-Objects
        ''' </summary>
        ''' <param name="pEntity">ProjektPosition-Objekt das gespeichert werden soll</param>
        ''' <param name="prefstrErrMsg">Rückgabe von Fehlermeldungen</param>
        Public Sub Update(pEntity As ProjektPosition, ByRef prefstrErrMsg As String)

            ' Cleared at the start, so an empty message after the call means the update ran
            ' without an exception.
            prefstrErrMsg = ""
            Try
                ' The cached text ends after the last set assignment, so the key condition is
                ' appended to a local copy and the cache itself stays without a where clause.
                Dim lstrUpdateString As String = SQLUpdateString
                lstrUpdateString = lstrUpdateString & " where [RecordNr] = @RecordNr"

                ' Parameters for the set list, built under the same filter as SQLUpdateString.
                Dim lParamDict As Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Removed first so that adding the key below cannot raise a duplicate-key error
                ' when the filter includes RecordNr or is empty.
                lParamDict.Remove("RecordNr")

                Dim dctParamDictFlat As New Generic.Dictionary(Of String, Object)
                ' Copies the remaining set parameters into a new dictionary in their existing
                ' enumeration order.
                Linq.Enumerable.ToList(lParamDict).ForEach(Sub(kvp) dctParamDictFlat.Add(kvp.Key, kvp.Value))
                ' RecordNr is always taken from the entity, so the where parameter exists even
                ' when the filter names only other columns. With filter {Text}, the parameters are
                ' Text and RecordNr, and the statement reads update <table> set [Text]=@Text where
                ' [RecordNr] = @RecordNr.
                dctParamDictFlat.Add("RecordNr", pEntity.RecordNr)

                ' Runs the update as a non-query against DBName with the set parameters plus the
                ' key.
                DA.DBNonQuery(DBName, lstrUpdateString, dctParamDictFlat)

            Catch ex As Exception
                ' Exceptions from building parameters or running the statement end up in
                ' prefstrErrMsg; the entity itself is not modified by this method.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
#End Region
    End Class

End Namespace
