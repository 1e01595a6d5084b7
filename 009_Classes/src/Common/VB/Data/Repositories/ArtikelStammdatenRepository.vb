Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
    Public Class ArtikelStammdatenRepository
        ' Veriables/Properties
        Private _DA As Classes.DataAccess

        ''' <summary>
        ''' Returns the DataAccess handed to the constructor. Every table-name lookup, select and
        ''' non-query in this class runs through it, so a repository instance is tied to one data
        ''' access object for its lifetime.
        ''' </summary>
        Private ReadOnly Property DA() As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Maps entity property names (keys) to database column names (values). Keys serve as SQL
        ''' parameter names, as select aliases after the table alias and as PropertiesFilter
        ''' entries, while values appear only inside square brackets in the SQL. The dictionary is
        ''' shared by all instances and built on first access.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping() As Generic.Dictionary(Of String, String)
            Get
                ' Lazy initialisation: the first read fills the shared dictionary, and later reads
                ' return the same instance.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Generic.Dictionary(Of String, String)
                    With _DBColumnMapping
                        ' Most pairs are identical; they are listed anyway so that every builder
                        ' can treat all columns alike.
                        .Add("ArtikelNr", "ArtikelNr")
                        .Add("Kurztext", "Kurztext")
                        .Add("Warengruppe", "Warengruppe")
                        .Add("AngelegtWann", "AngelegtWann")
                        .Add("AngelegtWer", "AngelegtWer")
                        .Add("GeändertWann", "GeändertWann")
                        .Add("GeändertWer", "GeändertWer")
                        .Add("BewegungWann", "BewegungWann")
                        .Add("Rabatt", "Rabatt")
                        .Add("NettoEK", "NettoEK")
                        .Add("Mengeneinheit", "Mengeneinheit")
                        .Add("Preiseinheit", "Preiseinheit")
                        .Add("Rabattgruppe", "Rabattgruppe")
                        .Add("MatchCode", "MatchCode")
                        ' Columns containing a hyphen get an underscore key, because an @
                        ' parameter or unbracketed alias containing "-" would be read by SQL as
                        ' subtraction. The bracketed value keeps the real column name.
                        .Add("Alternativ_Artikelnummer", "Alternativ-Artikelnummer")
                        .Add("Katalogseite", "Katalogseite")
                        .Add("Kupfer_Gewichtsmerker", "Kupfer-Gewichtsmerker")
                        .Add("Kupfer_Kennzahl", "Kupfer-Kennzahl")
                        .Add("Kupfer_Gewicht", "Kupfer-Gewicht")
                        .Add("EAN_Nummer", "EAN-Nummer")
                        .Add("Anbindungsnummer", "Anbindungsnummer")
                        .Add("W_Gruppe", "W-Gruppe")
                        .Add("Kostenart", "Kostenart")
                        .Add("Verpackungsmenge", "Verpackungsmenge")
                        .Add("Erstellerkürzel", "Erstellerkürzel")
                        .Add("Reverenznummer", "Reverenznummer")
                        .Add("Langtext", "Langtext")
                        .Add("Dimensionstext", "Dimensionstext")
                        .Add("Notizen", "Notizen")
                        .Add("Streckenpreis", "Streckenpreis")
                        .Add("Lagerpreis", "Lagerpreis")
                        .Add("Rechnungstext", "Rechnungstext")
                        .Add("Qualitätstext", "Qualitätstext")
                        .Add("Umsatz", "Umsatz")
                        .Add("UmsatzVorjahr", "UmsatzVorjahr")
                        .Add("Erlöskonto", "Erlöskonto")
                        .Add("Materialgruppe", "Materialgruppe")
                        .Add("Festpreis", "Festpreis")
                        .Add("Inventurkennzeichen", "Inventurkennzeichen")
                        .Add("Lieferkennzeichen", "Lieferkennzeichen")
                        .Add("Lohngruppe", "Lohngruppe")
                        .Add("Lohnminuten", "Lohnminuten")
                        .Add("LVNr", "LVNr")
                        .Add("MWSt", "MWSt")
                        .Add("Provision", "Provision")
                        .Add("Verwaltung", "Verwaltung")
                        .Add("Materialauflistung", "Materialauflistung")
                        .Add("ListenPreis", "ListenPreis")
                        .Add("ZuAbKalkulation", "ZuAbKalkulation")
                        .Add("Inventurmenge", "Inventurmenge")
                        .Add("WDMKennzeichen", "WDMKennzeichen")
                        .Add("BezugsKosten", "BezugsKosten")
                        .Add("KiloPreis", "KiloPreis")
                        .Add("Verschnitt", "Verschnitt")
                        .Add("GewichtProEinheit", "GewichtProEinheit")
                        .Add("Hilfsmittel", "Hilfsmittel")
                        .Add("MitZuschnitt", "MitZuschnitt")
                        .Add("VerschnittBezeichnung", "VerschnittBezeichnung")
                        ' RecordNr stays in the map so the select reads it back, but the insert
                        ' and update builders remove it, and the update adds it again only in its
                        ' WHERE clause.
                        .Add("RecordNr", "RecordNr")
                        .Add("KartonsProPalette", "KartonsProPalette")
                        .Add("ArtikelProKarton", "ArtikelProKarton")
                        .Add("EANNummer", "EANNummer")
                        .Add("PreiseinheitAlt", "PreiseinheitAlt")
                        ' Key and column differ only in case. Parameters and select aliases use
                        ' the key "EmpfVK", so the reader lookup searches for TableAlias &
                        ' "EmpfVK", not "empfVK".
                        .Add("EmpfVK", "empfVK")
                        .Add("RabattNichtPflegen", "RabattNichtPflegen")
                        .Add("DatanormSatzArt", "DatanormSatzArt")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        ''' <summary>
        ''' Shared backing field for DBColumnMapping. Nothing means not yet built.
        ''' </summary>
        Private Shared _DBColumnMapping As Generic.Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Logical database name. It is passed as the first argument to every DA call and supplies
        ''' the first six characters of TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName() As String
            Get
                Return "SArtik"
            End Get
        End Property

        ''' <summary>
        ''' Empty means all mapped columns. Once it holds entries, the select, insert and update
        ''' column lists and the parameter dictionary are limited to those keys. Entries must be
        ''' mapping keys such as "Alternativ_Artikelnummer", not column names such as
        ''' "Alternativ-Artikelnummer". Its CollectionChanged event clears the three cached SQL
        ''' strings.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' Cache for the insert statement. An empty string means "build on next access", which is
        ''' how Evt_PropertiesFilter_CollectionChanged forces a rebuild.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                ' Builds the statement only once per filter state. Later calls, including every
                ' Insert, reuse the cached text.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New Text.StringBuilder

                    ' Filtered copy of the mapping: every pair when PropertiesFilter is empty,
                    ' otherwise only the pairs whose key is listed.
                    Dim dicColMapping As New Generic.Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        ' Walking DBColumnMapping rather than the filter keeps the mapping's
                        ' column order and silently skips filter entries that are not mapping
                        ' keys.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' Removing the key is harmless when the filter already excluded RecordNr.
                    ' Insert drops the matching parameter, so the placeholders and parameters stay
                    ' in step.
                    dicColMapping.Remove("RecordNr")  ' Autoinc
                    ' Values and Keys are both read from the same dictionary, so position i in the
                    ' column list and position i in the parameter list refer to the same pair.
                    Dim lstDBColsValues = dicColMapping.Values.ToList
                    Dim lstDBColsKeys = dicColMapping.Keys.ToList

                    ' The table name is resolved through DA rather than hard-coded, so the
                    ' qualified name depends on the DataAccess instance.
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' For example, with the filter {"ArtikelNr", "Alternativ_Artikelnummer"} this
                    ' appends " ([ArtikelNr], [Alternativ-Artikelnummer])". The brackets let
                    ' hyphens and umlauts through as column names.
                    strSQL.Append(" ([" & String.Join("], [", lstDBColsValues) & "])")
                    ' Continuing the example, this appends " values (@ArtikelNr,
                    ' @Alternativ_Artikelnummer)". The parameter names are the mapping keys, which
                    ' CreateParamsDictFromEntity uses as dictionary keys.
                    strSQL.Append(" values (@" & String.Join(", @", lstDBColsKeys) & ")")
                    ' The result is stored so that the next access skips the rebuild until the
                    ' filter changes again.
                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Cache for the select statement that GetList extends with WHERE fragments. It follows the
        ''' same empty-means-rebuild rule as the insert cache.
        ''' </summary>
        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                ' Unlike the insert and update builders, this one keeps RecordNr, so loaded
                ' entities carry the key that Update and Delete need.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New Text.StringBuilder


                    ' Applies the same filter rule as the other builders, so the selected columns
                    ' and the properties CreateEntityFromDataReader can fill always match.
                    Dim dicColMapping As New Generic.Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    ' Each column is selected with an alias of TableAlias plus the mapping key.
                    ' CreateEntityFromDataReader searches for exactly those names.
                    strSQL.Append("select ")
                    For Each kvp In dicColMapping
                        ' Example: "SArtikStammd.[Alternativ-Artikelnummer] as
                        ' [SArtikStammdAlternativ_Artikelnummer], ". The alias turns the bracketed
                        ' column name into a key-based name that the reader lookup can rebuild.
                        strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Removes the trailing ", " left by the last loop pass.
                    strSQL.Remove(strSQL.Length - 2, 2)

                    ' The table gets the alias used in every column expression, so WHERE fragments
                    ' from the Get methods must refer to columns as TableAlias.[Column].
                    strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    ' Cached until the filter changes. GetList appends the caller's WHERE fragment
                    ' to this text on each call without altering the cache.
                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Cache for the SET part of the update statement. Update appends the WHERE clause to a
        ''' copy on each call, so the cached text never contains it.
        ''' </summary>
        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Rebuilt only after the filter has changed, otherwise reused across all Update
                ' calls.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New Text.StringBuilder

                    Dim dicColMapping As New Generic.Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is kept out of the SET list so the key column is never assigned.
                    ' Update still supplies @RecordNr for its WHERE clause.
                    dicColMapping.Remove("RecordNr")  ' Autoinc

                    ' Starts "update <table> set " with the table name resolved by DA. No alias is
                    ' used here, so the WHERE clause Update adds names [RecordNr] directly.
                    strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp In dicColMapping
                        ' Produces pairs such as
                        ' "[Alternativ-Artikelnummer]=@Alternativ_Artikelnummer, ", with the
                        ' bracketed column name on the left and the key-named parameter on the
                        ' right.
                        strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Removes the final ", " so Update can append " where ..." directly.
                    strSQL.Remove(strSQL.Length - 2, 2)

                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Built from the first six characters of each name: Left("SArtik", 6) &amp;
        ''' Left("Stammdaten", 6) = "SArtikStammd". It is Shared because CreateEntityFromDataReader
        ''' is Shared and needs it too.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                ' Left returns the whole string when it is shorter than six characters, so short
                ' names pass through unchanged.
                Return Microsoft.VisualBasic.Left(DBName, 6) & Microsoft.VisualBasic.Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Logical table name. It is resolved through DA.GetTableName together with DBName and
        ''' supplies the second half of TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Stammdaten"
            End Get
        End Property

        ''' <summary>
        ''' Runs on any change to PropertiesFilter (add, remove, clear, replace) and marks all three
        ''' SQL caches for rebuild, so the next statement reflects the new filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            ' Resetting to empty, rather than rebuilding here, defers the work until a statement
            ' is next needed, and a batch of filter edits then costs a single rebuild.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' Stores the DataAccess and subscribes to PropertiesFilter changes. The subscription must
        ''' exist before any filter edit, or stale cached SQL could outlive a change.
        ''' </summary>
        Public Sub New(pDA As Classes.DataAccess)
            _DA = pDA

            ' Removing the handler before adding it keeps at most one subscription, so each filter
            ' change clears the caches once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Turns the current reader row into an entity. It is passed to DA.DBSelect as a delegate
        ''' and is Shared because it depends only on the reader and TableAlias. A property whose
        ''' aliased column is missing from the result, for example because PropertiesFilter narrowed
        ''' the select, keeps the default value of a new ArtikelStammdaten.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ArtikelStammdaten
            ' Reads all column names of the result into a list so that each property can be found
            ' by name. List.IndexOf compares ordinally and case-sensitively, so the names must
            ' match the select aliases exactly.
            Dim lstColumnNames = (From j In Enumerable.Range(0, pDataReader.FieldCount) Let a = pDataReader.GetName(j) Select a).ToList
            ' Receives the result of each lookup. A value of -1 means the aliased column is absent
            ' and the assignment is skipped.
            Dim intOrdinal As Integer

            ' The With block fills properties in mapping order. Adding a column requires entries
            ' in DBColumnMapping, here and in CreateParamsDictFromEntity.
            Dim objRetVal As New ArtikelStammdaten
            With objRetVal
                ' Looks up "SArtikStammdArtikelNr", the alias the select gives to [ArtikelNr].
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "ArtikelNr")
                If intOrdinal >= 0 Then
                    ' Uses the DataAccess conversion helpers rather than VB's built-in
                    ' conversions. The helper chosen for each field must match the entity property
                    ' type.
                    .ArtikelNr = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Kurztext")
                If intOrdinal >= 0 Then
                    .Kurztext = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Warengruppe")
                If intOrdinal >= 0 Then
                    .Warengruppe = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "AngelegtWann")
                If intOrdinal >= 0 Then
                    ' Date columns go through DataAccess.CDate, and the same applies to
                    ' GeändertWann and BewegungWann below.
                    .AngelegtWann = Common.VB.Classes.DataAccess.CDate(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "AngelegtWer")
                If intOrdinal >= 0 Then
                    .AngelegtWer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "GeändertWann")
                If intOrdinal >= 0 Then
                    .GeändertWann = Common.VB.Classes.DataAccess.CDate(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "GeändertWer")
                If intOrdinal >= 0 Then
                    .GeändertWer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "BewegungWann")
                If intOrdinal >= 0 Then
                    .BewegungWann = Common.VB.Classes.DataAccess.CDate(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Rabatt")
                If intOrdinal >= 0 Then
                    ' Monetary and measured fields such as Rabatt and NettoEK are read as Double
                    ' through DataAccess.CDbl.
                    .Rabatt = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "NettoEK")
                If intOrdinal >= 0 Then
                    .NettoEK = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Mengeneinheit")
                If intOrdinal >= 0 Then
                    .Mengeneinheit = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Preiseinheit")
                If intOrdinal >= 0 Then
                    ' Preiseinheit is read as an Integer, while PreiseinheitAlt further down uses
                    ' the same conversion.
                    .Preiseinheit = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Rabattgruppe")
                If intOrdinal >= 0 Then
                    .Rabattgruppe = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "MatchCode")
                If intOrdinal >= 0 Then
                    .MatchCode = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Alternativ_Artikelnummer")
                If intOrdinal >= 0 Then
                    .Alternativ_Artikelnummer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Katalogseite")
                If intOrdinal >= 0 Then
                    .Katalogseite = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Kupfer_Gewichtsmerker")
                If intOrdinal >= 0 Then
                    ' Kupfer_Gewichtsmerker and Kostenart are the fields read as Byte, so their
                    ' entity properties must accept a Byte.
                    .Kupfer_Gewichtsmerker = Common.VB.Classes.DataAccess.CByte(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Kupfer_Kennzahl")
                If intOrdinal >= 0 Then
                    .Kupfer_Kennzahl = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Kupfer_Gewicht")
                If intOrdinal >= 0 Then
                    .Kupfer_Gewicht = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "EAN_Nummer")
                If intOrdinal >= 0 Then
                    .EAN_Nummer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Anbindungsnummer")
                If intOrdinal >= 0 Then
                    .Anbindungsnummer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "W_Gruppe")
                If intOrdinal >= 0 Then
                    .W_Gruppe = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Kostenart")
                If intOrdinal >= 0 Then
                    .Kostenart = Common.VB.Classes.DataAccess.CByte(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Verpackungsmenge")
                If intOrdinal >= 0 Then
                    .Verpackungsmenge = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Erstellerkürzel")
                If intOrdinal >= 0 Then
                    .Erstellerkürzel = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Reverenznummer")
                If intOrdinal >= 0 Then
                    .Reverenznummer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Langtext")
                If intOrdinal >= 0 Then
                    .Langtext = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Dimensionstext")
                If intOrdinal >= 0 Then
                    .Dimensionstext = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Notizen")
                If intOrdinal >= 0 Then
                    .Notizen = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Streckenpreis")
                If intOrdinal >= 0 Then
                    .Streckenpreis = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Lagerpreis")
                If intOrdinal >= 0 Then
                    .Lagerpreis = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Rechnungstext")
                If intOrdinal >= 0 Then
                    .Rechnungstext = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Qualitätstext")
                If intOrdinal >= 0 Then
                    .Qualitätstext = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Umsatz")
                If intOrdinal >= 0 Then
                    .Umsatz = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "UmsatzVorjahr")
                If intOrdinal >= 0 Then
                    .UmsatzVorjahr = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Erlöskonto")
                If intOrdinal >= 0 Then
                    .Erlöskonto = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Materialgruppe")
                If intOrdinal >= 0 Then
                    .Materialgruppe = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Festpreis")
                If intOrdinal >= 0 Then
                    .Festpreis = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Inventurkennzeichen")
                If intOrdinal >= 0 Then
                    ' The flag fields read through DataAccess.CBool are Inventurkennzeichen,
                    ' WDMKennzeichen, MitZuschnitt and RabattNichtPflegen.
                    .Inventurkennzeichen = Common.VB.Classes.DataAccess.CBool(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Lieferkennzeichen")
                If intOrdinal >= 0 Then
                    .Lieferkennzeichen = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Lohngruppe")
                If intOrdinal >= 0 Then
                    .Lohngruppe = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Lohnminuten")
                If intOrdinal >= 0 Then
                    .Lohnminuten = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "LVNr")
                If intOrdinal >= 0 Then
                    .LVNr = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "MWSt")
                If intOrdinal >= 0 Then
                    .MWSt = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Provision")
                If intOrdinal >= 0 Then
                    .Provision = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Verwaltung")
                If intOrdinal >= 0 Then
                    .Verwaltung = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Materialauflistung")
                If intOrdinal >= 0 Then
                    .Materialauflistung = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "ListenPreis")
                If intOrdinal >= 0 Then
                    .ListenPreis = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "ZuAbKalkulation")
                If intOrdinal >= 0 Then
                    .ZuAbKalkulation = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Inventurmenge")
                If intOrdinal >= 0 Then
                    .Inventurmenge = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "WDMKennzeichen")
                If intOrdinal >= 0 Then
                    .WDMKennzeichen = Common.VB.Classes.DataAccess.CBool(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "BezugsKosten")
                If intOrdinal >= 0 Then
                    .BezugsKosten = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "KiloPreis")
                If intOrdinal >= 0 Then
                    .KiloPreis = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Verschnitt")
                If intOrdinal >= 0 Then
                    .Verschnitt = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "GewichtProEinheit")
                If intOrdinal >= 0 Then
                    .GewichtProEinheit = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "Hilfsmittel")
                If intOrdinal >= 0 Then
                    .Hilfsmittel = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "MitZuschnitt")
                If intOrdinal >= 0 Then
                    .MitZuschnitt = Common.VB.Classes.DataAccess.CBool(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "VerschnittBezeichnung")
                If intOrdinal >= 0 Then
                    .VerschnittBezeichnung = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                ' RecordNr is read like any other column. It is the value GetByRecordNr, Update
                ' and Delete rely on.
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "RecordNr")
                If intOrdinal >= 0 Then
                    .RecordNr = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "KartonsProPalette")
                If intOrdinal >= 0 Then
                    .KartonsProPalette = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "ArtikelProKarton")
                If intOrdinal >= 0 Then
                    .ArtikelProKarton = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "EANNummer")
                If intOrdinal >= 0 Then
                    .EANNummer = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "PreiseinheitAlt")
                If intOrdinal >= 0 Then
                    .PreiseinheitAlt = Common.VB.Classes.DataAccess.CInt(pDataReader(intOrdinal))
                End If
                ' The lookup uses the key "EmpfVK" because the select aliased column [empfVK] as
                ' TableAlias & "EmpfVK".
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "EmpfVK")
                If intOrdinal >= 0 Then
                    .EmpfVK = Common.VB.Classes.DataAccess.CDbl(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "RabattNichtPflegen")
                If intOrdinal >= 0 Then
                    .RabattNichtPflegen = Common.VB.Classes.DataAccess.CBool(pDataReader(intOrdinal))
                End If
                intOrdinal = lstColumnNames.IndexOf(TableAlias & "DatanormSatzArt")
                If intOrdinal >= 0 Then
                    .DatanormSatzArt = Common.VB.Classes.DataAccess.CStr(pDataReader(intOrdinal))
                End If
            End With
            ' Returned as soon as the mapped columns present in the row have been assigned. No
            ' other validation is done.
            Return objRetVal
        End Function

        ''' <summary>
        ''' Builds SQL parameters from an entity, keyed by mapping key to match the @ names in the
        ''' cached insert and update statements. Each entry uses the same PropertiesFilter test as
        ''' the SQL builders, so a filtered statement gets exactly the parameters it references,
        ''' plus RecordNr, which callers remove.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As ArtikelStammdaten) As Generic.Dictionary(Of String, Object)
            Dim dicRetVal As New Generic.Dictionary(Of String, Object)
            With dicRetVal
                ' With an empty filter every one of the mapped properties is added. Otherwise only
                ' the listed keys are added, for example {"ArtikelNr"} yields a single entry.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtikelNr") Then
                    .Add("ArtikelNr", pEntity.ArtikelNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kurztext") Then
                    .Add("Kurztext", pEntity.Kurztext)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Warengruppe") Then
                    .Add("Warengruppe", pEntity.Warengruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then
                    .Add("AngelegtWann", pEntity.AngelegtWann)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then
                    .Add("AngelegtWer", pEntity.AngelegtWer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then
                    .Add("GeändertWann", pEntity.GeändertWann)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then
                    .Add("GeändertWer", pEntity.GeändertWer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BewegungWann") Then
                    .Add("BewegungWann", pEntity.BewegungWann)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then
                    .Add("Rabatt", pEntity.Rabatt)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NettoEK") Then
                    .Add("NettoEK", pEntity.NettoEK)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mengeneinheit") Then
                    .Add("Mengeneinheit", pEntity.Mengeneinheit)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preiseinheit") Then
                    .Add("Preiseinheit", pEntity.Preiseinheit)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabattgruppe") Then
                    .Add("Rabattgruppe", pEntity.Rabattgruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MatchCode") Then
                    .Add("MatchCode", pEntity.MatchCode)
                End If
                ' The key uses an underscore to match @Alternativ_Artikelnummer in the SQL, not
                ' the hyphenated column name.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Alternativ_Artikelnummer") Then
                    .Add("Alternativ_Artikelnummer", pEntity.Alternativ_Artikelnummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Katalogseite") Then
                    .Add("Katalogseite", pEntity.Katalogseite)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kupfer_Gewichtsmerker") Then
                    .Add("Kupfer_Gewichtsmerker", pEntity.Kupfer_Gewichtsmerker)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kupfer_Kennzahl") Then
                    .Add("Kupfer_Kennzahl", pEntity.Kupfer_Kennzahl)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kupfer_Gewicht") Then
                    .Add("Kupfer_Gewicht", pEntity.Kupfer_Gewicht)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EAN_Nummer") Then
                    .Add("EAN_Nummer", pEntity.EAN_Nummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Anbindungsnummer") Then
                    .Add("Anbindungsnummer", pEntity.Anbindungsnummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("W_Gruppe") Then
                    .Add("W_Gruppe", pEntity.W_Gruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kostenart") Then
                    .Add("Kostenart", pEntity.Kostenart)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verpackungsmenge") Then
                    .Add("Verpackungsmenge", pEntity.Verpackungsmenge)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erstellerkürzel") Then
                    .Add("Erstellerkürzel", pEntity.Erstellerkürzel)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reverenznummer") Then
                    .Add("Reverenznummer", pEntity.Reverenznummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Langtext") Then
                    .Add("Langtext", pEntity.Langtext)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dimensionstext") Then
                    .Add("Dimensionstext", pEntity.Dimensionstext)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then
                    .Add("Notizen", pEntity.Notizen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Streckenpreis") Then
                    .Add("Streckenpreis", pEntity.Streckenpreis)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lagerpreis") Then
                    .Add("Lagerpreis", pEntity.Lagerpreis)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rechnungstext") Then
                    .Add("Rechnungstext", pEntity.Rechnungstext)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Qualitätstext") Then
                    .Add("Qualitätstext", pEntity.Qualitätstext)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Umsatz") Then
                    .Add("Umsatz", pEntity.Umsatz)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UmsatzVorjahr") Then
                    .Add("UmsatzVorjahr", pEntity.UmsatzVorjahr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erlöskonto") Then
                    .Add("Erlöskonto", pEntity.Erlöskonto)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialgruppe") Then
                    .Add("Materialgruppe", pEntity.Materialgruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Festpreis") Then
                    .Add("Festpreis", pEntity.Festpreis)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Inventurkennzeichen") Then
                    .Add("Inventurkennzeichen", pEntity.Inventurkennzeichen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lieferkennzeichen") Then
                    .Add("Lieferkennzeichen", pEntity.Lieferkennzeichen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then
                    .Add("Lohngruppe", pEntity.Lohngruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnminuten") Then
                    .Add("Lohnminuten", pEntity.Lohnminuten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LVNr") Then
                    .Add("LVNr", pEntity.LVNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWSt") Then
                    .Add("MWSt", pEntity.MWSt)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Provision") Then
                    .Add("Provision", pEntity.Provision)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verwaltung") Then
                    .Add("Verwaltung", pEntity.Verwaltung)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialauflistung") Then
                    .Add("Materialauflistung", pEntity.Materialauflistung)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ListenPreis") Then
                    .Add("ListenPreis", pEntity.ListenPreis)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbKalkulation") Then
                    .Add("ZuAbKalkulation", pEntity.ZuAbKalkulation)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Inventurmenge") Then
                    .Add("Inventurmenge", pEntity.Inventurmenge)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WDMKennzeichen") Then
                    .Add("WDMKennzeichen", pEntity.WDMKennzeichen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BezugsKosten") Then
                    .Add("BezugsKosten", pEntity.BezugsKosten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KiloPreis") Then
                    .Add("KiloPreis", pEntity.KiloPreis)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verschnitt") Then
                    .Add("Verschnitt", pEntity.Verschnitt)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewichtProEinheit") Then
                    .Add("GewichtProEinheit", pEntity.GewichtProEinheit)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Hilfsmittel") Then
                    .Add("Hilfsmittel", pEntity.Hilfsmittel)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitZuschnitt") Then
                    .Add("MitZuschnitt", pEntity.MitZuschnitt)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VerschnittBezeichnung") Then
                    .Add("VerschnittBezeichnung", pEntity.VerschnittBezeichnung)
                End If
                ' RecordNr is included like the others. Insert and Update both remove it, and
                ' Update re-adds it for its WHERE clause.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KartonsProPalette") Then
                    .Add("KartonsProPalette", pEntity.KartonsProPalette)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtikelProKarton") Then
                    .Add("ArtikelProKarton", pEntity.ArtikelProKarton)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EANNummer") Then
                    .Add("EANNummer", pEntity.EANNummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PreiseinheitAlt") Then
                    .Add("PreiseinheitAlt", pEntity.PreiseinheitAlt)
                End If
                ' The key "EmpfVK" matches the @EmpfVK placeholder even though the column is
                ' spelled "empfVK".
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EmpfVK") Then
                    .Add("EmpfVK", pEntity.EmpfVK)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RabattNichtPflegen") Then
                    .Add("RabattNichtPflegen", pEntity.RabattNichtPflegen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatanormSatzArt") Then
                    .Add("DatanormSatzArt", pEntity.DatanormSatzArt)
                End If
            End With
            ' Entries appear in the same order as DBColumnMapping, but the SQL binds them by name.
            Return dicRetVal
        End Function

        ''' <summary>
        ''' Deletes one row by RecordNr. The statement is fixed and does not depend on
        ''' PropertiesFilter. Errors are not thrown; they are returned as text in prefstrErrMsg,
        ''' which is cleared first so an empty value signals success.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' There is no table alias here, so the column is named directly as [RecordNr].
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                With dicParams
                    .Add("RecordNr", pintRecordNr)
                End With
                ' The row count affected is not inspected, so deleting a RecordNr that does not
                ' exist still leaves prefstrErrMsg empty.
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                ' Any exception from the table lookup or the statement becomes a message via
                ' ErrorHelper.GetErrMsg instead of propagating to the caller.
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Loads one entity by RecordNr through the filtered select. If no row matches, it returns
        ''' Nothing with an empty message. On error it returns Nothing with the message set.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As ArtikelStammdaten
            Dim objRetVal As ArtikelStammdaten = Nothing
            prefstrErrMsg = ""
            Try
                ' Uses the alias because the cached select declares the table "as SArtikStammd",
                ' e.g. "where SArtikStammd.[RecordNr] = @RecordNr".
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                With dicParams
                    .Add("RecordNr", pintRecordNr)
                End With
                ' GetList writes to the same ByRef message, so a failure inside it reaches the
                ' caller through prefstrErrMsg while the list comes back empty.
                Dim lstRetVal = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' If several rows matched, only the first in the order returned is used.
                If lstRetVal.Count > 0 Then
                    objRetVal = lstRetVal(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
            Return objRetVal
        End Function

        ''' <summary>
        ''' Loads the first entity whose article number equals the argument. A null or empty
        ''' argument also matches rows whose ArtikelNr is NULL.
        ''' </summary>
        Public Function GetByArtikelNr(pstrArtikelNr As String, ByRef prefstrErrMsg As String) As ArtikelStammdaten
            Dim objRetVal As ArtikelStammdaten = Nothing
            prefstrErrMsg = ""
            Try
                ' For "4711" this yields "where (SArtikStammd.[ArtikelNr] = @ArtikelNr)". For ""
                ' or Nothing it yields "where (SArtikStammd.[ArtikelNr] = @ArtikelNr or
                ' SArtikStammd.[ArtikelNr] is null)", because an equality test never matches NULL.
                Dim strAddSQL As String = "where (" & TableAlias & ".[ArtikelNr] = @ArtikelNr" & If(String.IsNullOrEmpty(pstrArtikelNr), " or " & TableAlias & ".[ArtikelNr] is null)", ")")
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                With dicParams
                    ' The parameter is added even when the argument is Nothing.
                    .Add("ArtikelNr", pstrArtikelNr)
                End With
                ' Only the first match is kept, so a duplicate article number still returns a
                ' single entity.
                Dim lstRetVal = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstRetVal.Count > 0 Then
                    objRetVal = lstRetVal(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
            Return objRetVal
        End Function

        ''' <summary>
        ''' Central read path: it appends a WHERE fragment to the cached filtered select and maps
        ''' rows via CreateEntityFromDataReader. On error it returns an empty list, never Nothing,
        ''' with the message set.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Generic.Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ArtikelStammdaten)
            Dim lstRetVal As New List(Of ArtikelStammdaten)
            prefstrErrMsg = ""
            Try
                ' The fragment is appended verbatim after a space, so it must start with "where"
                ' (or be empty) and refer to columns through TableAlias.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only ArtikelStammdaten instances from whatever DBSelect returns,
                ' then ToList materialises the result.
                lstRetVal = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of ArtikelStammdaten).ToList

            Catch ex As Exception
                ' The list stays the empty one created above, so callers can still test Count
                ' after a failure.
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
            Return lstRetVal
        End Function

        ''' <summary>
        ''' Returns every row, limited to the filtered columns, by passing no WHERE fragment and no
        ''' parameters.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArtikelStammdaten)
            ' Delegates to the private overload, so the same error handling and empty-list
            ' fallback apply.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Inserts one entity using the cached insert statement, leaving RecordNr to the database.
        ''' Only the columns allowed by PropertiesFilter are written. Errors come back through
        ''' prefstrErrMsg rather than as exceptions.
        ''' </summary>
        Public Sub Insert(pEntity As ArtikelStammdaten, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Reading SQLInsertString builds the statement on first use after any filter
                ' change.
                Dim strSQL As String = SQLInsertString
                ' The parameter dictionary comes from the same filtered key set as the statement's
                ' @ placeholders.
                Dim dicParams As Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(CType(pEntity, ArtikelStammdaten))
                ' The statement has no @RecordNr placeholder, so the matching parameter is
                ' dropped. Remove does nothing if the filter already left it out.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Updates the row whose RecordNr equals the entity's, writing only the columns allowed by
        ''' PropertiesFilter. Errors come back through prefstrErrMsg.
        ''' </summary>
        Public Sub Update(pEntity As ArtikelStammdaten, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                ' The WHERE clause is appended to a local copy, so the cached SET text stays
                ' reusable, e.g. "update <table> set [ArtikelNr]=@ArtikelNr where [RecordNr] =
                ' @RecordNr".
                strSQL &= $" where [RecordNr] = @RecordNr"

                ' Dictionary erstellen und RecordNr aus Update-Params entfernen
                Dim dicParams As Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(CType(pEntity, ArtikelStammdaten))
                ' Removing the entry first means the later Add of RecordNr cannot hit a duplicate
                ' key, which Dictionary.Add would reject with an exception.
                dicParams.Remove("RecordNr")
                ' Ein neues Dictionary für diese Methode mit Key als String und Value als Object erstellen
                Dim dicNewParams As New Generic.Dictionary(Of String, Object)
                ' ToList verwenden, um my.dict.foreach zu emulieren
                dicParams.ToList.ForEach(Sub(kvp)
                                             ' Key und Value aus dem Pair entnehmen und unter dem Key einfügen
                                             dicNewParams.Add(kvp.Key, kvp.Value)
                                         End Sub)
                ' Recordnr immer einfügen
                dicNewParams.Add("RecordNr", pEntity.RecordNr)

                ' The parameters are the filtered SET values plus RecordNr for the WHERE clause,
                ' matching the placeholders in strSQL.
                DA.DBNonQuery(DBName, strSQL, dicNewParams)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the articles whose number starts with the given prefix. A null or empty prefix
        ''' adds no WHERE clause and so returns every row.
        ''' </summary>
        Public Function GetListByDatanormKZ(pstrDatanormKZ As String, ByRef prefstrErrMsg As String) As List(Of ArtikelStammdaten)
            ' Inklusive Artikelnummer <--> pstrDatanormKZ ist noch als Prefix vorhanden
            Dim lstRetVal As List(Of ArtikelStammdaten) = Nothing
            prefstrErrMsg = ""
            Try
                ' Stays empty when no prefix is given, so GetList runs the bare select.
                Dim strAddSQL As String = String.Empty
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                ' Only a non-empty prefix adds the LIKE condition and its parameter.
                If Not String.IsNullOrEmpty(pstrDatanormKZ) Then
                    strAddSQL = "where (" & TableAlias & ".[ArtikelNr] like @DatanormKZ)"
                    ' The wildcard is appended to the value, not the SQL: "ABC" becomes the
                    ' parameter "ABC%". Any % or _ inside the argument also act as LIKE wildcards.
                    dicParams.Add("DatanormKZ", pstrDatanormKZ & "%")
                End If
                ' GetList returns an empty list on failure, so this result is Nothing only if an
                ' exception occurs before or during the call itself.
                lstRetVal = GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
            Return lstRetVal
        End Function

        ''' <summary>
        ''' Returns all articles whose DatanormSatzArt equals the argument exactly. Errors come back
        ''' through prefstrErrMsg, and the list may be Nothing if an exception occurs outside
        ''' GetList.
        ''' </summary>
        Public Function GetListByDatanormSatzArt(pstrDatanormSatzArt As String, ByRef prefstrErrMsg As String) As List(Of ArtikelStammdaten)
            Dim lstRetVal As List(Of ArtikelStammdaten) = Nothing
            prefstrErrMsg = ""
            Try
                ' An equality test, so a Nothing argument does not select rows whose
                ' DatanormSatzArt is NULL, unlike the explicit NULL branch in GetByArtikelNr.
                Dim strAddSQL As String = "where (" & TableAlias & ".[DatanormSatzArt]=@DatanormSatzart)"
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                With dicParams
                    ' The parameter is added under the key "DatanormSatzArt", the name the
                    ' fragment above refers to.
                    .Add("DatanormSatzArt", pstrDatanormSatzArt)
                End With
                ' Uses the same filtered select and alias-based row mapping as the other read
                ' methods.
                lstRetVal = GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex)
            End Try
            Return lstRetVal
        End Function

    End Class
End Namespace
