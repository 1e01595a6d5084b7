' Reads and writes project pre-mask records that are split across two tables, the main table
' TableName and a companion table TableName2 linked through PrjNr2, and maps them to and from
' PrjVormaske entities. Two shared dictionaries pair entity-side keys with database column names.
' Lazily built SQL strings, cached per instance, are derived from these dictionaries and narrowed
' by PropertiesFilter, and any change to that filter clears the cache. Reads run one left-joined
' select through GetList, whose column aliases CreateEntityFromDataReader matches by name. Writes
' send parameter dictionaries built from the entity to the main table and then insert or update
' the companion row by project number. Delete removes the dependent data inside a transaction
' scope before it removes the main row.
Imports Common.VB.Data.Entities
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports System.Text

Namespace Common.VB.Data.Repositories

    ''' <summary>
    ''' Die Klasse kapselt die Datenzugriffs-Logik
    ''' für die Verwendung des Entity-Objekts "PrjVormaske".
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PrjVormaskeRepository

#Region "Field members"
        ''' <summary>
        ''' Data-access object handed to the constructor. Every SQL statement this class runs goes
        ''' through it, together with DBName and one of the two table names, and Delete hands it on
        ''' to the repositories it creates.
        ''' </summary>
        Private _DA As DataAccess
        ''' <summary>
        ''' Mapping keys that restrict what the repository reads and writes; an empty collection
        ''' means all fields. The one collection narrows both tables, all SQL strings, both
        ''' parameter dictionaries and, through the selected aliases, which entity properties get
        ''' filled. It is created with the instance and never reassigned, so the CollectionChanged
        ''' subscription made in the constructor stays attached to it.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' Shared across all instances and built on first access. It maps each entity-side key,
        ''' which also serves as the SQL parameter name and the alias suffix, to a main-table column
        ''' name.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Companion-table counterpart of _DBColumnMapping. It is also shared, built lazily and
        ''' keyed the same way.
        ''' </summary>
        Private Shared _DBColumnMapping2 As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Cached SQL texts, built from the mappings and the filter as it stands at first use. An
        ''' empty string means the text has not been built yet, and that is also the value the
        ''' CollectionChanged handler resets them to.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLInsertString2 As String = ""
        ''' <summary>
        ''' The cached select reads both tables at once through a left join, so every read of either
        ''' table's fields goes through this single text.
        ''' </summary>
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""
        Private _SQLUpdateString2 As String = ""


#End Region 'Field members

#Region "Properties and methods"

#Region "Properties"

        ''' <summary>
        ''' There is no setter, so the data-access object stays fixed for the lifetime of the
        ''' repository.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Builds the main-table map on the first read and returns the same dictionary on every
        ''' later read. Keys are the names used for SQL parameters, result aliases and
        ''' PropertiesFilter entries, and values are the column names the builders put in brackets.
        ''' RecordNr is part of the map so that it can be selected, but the insert and update
        ''' builders drop it.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                ' Dictionary.Add throws on a duplicate key, so listing a field twice below would
                ' make the first access to this property fail.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("PrjNr", "PrjNr")
                        .Add("PrjSuchbegriff", "PrjSuchbegriff")
                        .Add("PrjBezeichnung", "PrjBezeichnung")
                        .Add("PrjEDatum", "PrjEDatum")
                        .Add("PrjEName", "PrjEName")
                        .Add("PrjBDatum", "PrjBDatum")
                        .Add("PrjBName", "PrjBName")
                        .Add("Status", "Status")
                        .Add("Erledigt", "Erledigt")
                        .Add("Lohngruppe", "Lohngruppe")
                        .Add("Materialgruppe", "Materialgruppe")
                        .Add("Fremdgruppe", "Fremdgruppe")
                        .Add("HNr", "HNr")
                        .Add("HAnrede", "HAnrede")
                        .Add("HName1", "HName1")
                        .Add("HName2", "HName2")
                        .Add("HName3", "HName3")
                        .Add("HName4", "HName4")
                        .Add("HStraße", "HStraße")
                        .Add("HNKZ", "HNKZ")
                        .Add("HPLZ", "HPLZ")
                        .Add("HOrt", "HOrt")
                        .Add("HTelefon", "HTelefon")
                        .Add("HFax", "HFax")
                        .Add("HMobil", "HMobil")
                        .Add("BNr", "BNr")
                        .Add("BAdresse", "BAdresse")
                        .Add("AngebotAdresse", "AngebotAdresse")
                        .Add("RechnungsAdresse", "RechnungsAdresse")
                        .Add("ArchAdresse", "ArchAdresse")
                        .Add("AufbestAdresse", "AufbestAdresse")
                        .Add("Bestellzeichen", "Bestellzeichen")
                        .Add("AnschreibenAngebot", "AnschreibenAngebot")
                        .Add("SchlußtextAngebot", "SchlußtextAngebot")
                        .Add("AnschreibenAuftragsbest", "AnschreibenAuftragsbest")
                        .Add("SchlußtextAuftragsbest", "SchlußtextAuftragsbest")
                        .Add("AnschreibenRechnung", "AnschreibenRechnung")
                        .Add("SchlußtextRechnung", "SchlußtextRechnung")
                        .Add("MWSt", "MWSt")
                        .Add("Werbezeilen1", "Werbezeilen1")
                        .Add("Werbezeilen2", "Werbezeilen2")
                        .Add("Endwert", "Endwert")
                        .Add("RechnungsNr", "RechnungsNr")
                        .Add("RechnungsDatum", "RechnungsDatum")
                        .Add("GutschriftNr", "GutschriftNr")
                        .Add("ZBedSkontoZeit", "ZBedSkontoZeit")
                        .Add("ZBedSkonto", "ZBedSkonto")
                        .Add("ZBedFrist", "ZBedFrist")
                        .Add("ZBedText", "ZBedText")
                        .Add("LBed", "LBed")
                        .Add("AuszuführendeArbeiten", "AuszuführendeArbeiten")
                        .Add("Lieferung", "Lieferung")
                        .Add("Material", "Material")
                        .Add("Zeit", "Zeit")
                        .Add("Bemerkung", "Bemerkung")
                        .Add("Fahrtpauschale", "Fahrtpauschale")
                        .Add("PosStart", "PosStart")
                        .Add("PosErhöhen", "PosErhöhen")
                        .Add("TitelStart", "TitelStart")
                        .Add("TitelErhöhen", "TitelErhöhen")
                        .Add("GewerkStart", "GewerkStart")
                        .Add("GewerkErhöhen", "GewerkErhöhen")
                        .Add("LosStart", "LosStart")
                        .Add("LosErhöhen", "LosErhöhen")
                        .Add("AutoNr", "AutoNr")
                        .Add("GAEBIMPOFile", "GAEBIMPOFile")
                        .Add("Wiedervorlage", "Wiedervorlage")
                        ' The only entry here whose key and column differ. The parameter and the
                        ' alias use Technischer_Leiter, while the builders emit [Technischer
                        ' Leiter], and the brackets make the space legal in SQL. Example: the
                        ' update builder writes [Technischer Leiter]=@Technischer_Leiter.
                        .Add("Technischer_Leiter", "Technischer Leiter")
                        .Add("Projektart", "Projektart")
                        .Add("Auftragseingang", "Auftragseingang")
                        .Add("AusführungGeplantVon", "AusführungGeplantVon")
                        .Add("AusführungGeplantBis", "AusführungGeplantBis")
                        .Add("AbnahmeAm", "AbnahmeAm")
                        .Add("AusführungIstVon", "AusführungIstVon")
                        .Add("AusführungIstBis", "AusführungIstBis")
                        .Add("Volumen", "Volumen")
                        .Add("Angebotsabgabe", "Angebotsabgabe")
                        .Add("Zuschlagsfrist", "Zuschlagsfrist")
                        .Add("Wetterabhängig", "Wetterabhängig")
                        .Add("DruckNotizAngebot", "DruckNotizAngebot")
                        .Add("DruckNotizAuftragsbest", "DruckNotizAuftragsbest")
                        .Add("DruckNotizRechnung", "DruckNotizRechnung")
                        .Add("AuslBetrag", "AuslBetrag")
                        .Add("AuslBerechnung", "AuslBerechnung")
                        .Add("LohnMatgruppenausLV", "LohnMatgruppenausLV")
                        .Add("Sachbearbeiter", "Sachbearbeiter")
                        .Add("Rundung", "Rundung")
                        .Add("Streckenpreis", "Streckenpreis")
                        .Add("DBVersion", "DBVersion")
                        .Add("KorrekturNotwendig", "KorrekturNotwendig")
                        .Add("Gebäudebezeichnung", "Gebäudebezeichnung")
                        .Add("Verfügungsbetrag", "Verfügungsbetrag")
                        .Add("SAPAngebotsNr", "SAPAngebotsNr")
                        .Add("AnsprechpartnerNr", "AnsprechpartnerNr")
                        .Add("Kontierungsobjekt", "Kontierungsobjekt")
                        .Add("LetztenPreisVerwenden", "LetztenPreisVerwenden")
                        .Add("Musterprojekt", "Musterprojekt")
                        .Add("Gebäudetyp", "Gebäudetyp")
                        .Add("ProjektGesperrt", "ProjektGesperrt")
                        .Add("ZeitZuschlag", "ZeitZuschlag")
                        .Add("Projektgruppe", "Projektgruppe")
                        .Add("GewaehrleistungProz", "GewaehrleistungProz")
                        .Add("GewaehrleistungBez", "GewaehrleistungBez")
                        .Add("GewaehrleistungDatum", "GewaehrleistungDatum")
                        .Add("MareonJobERP", "MareonJobERP")
                        .Add("MareonEP", "MareonEP")
                        .Add("AnschreibenDeckblattAngebot", "AnschreibenDeckblattAngebot")
                        .Add("AnschreibenDeckblattRechnung", "AnschreibenDeckblattRechnung")
                        .Add("Privatkunde", "Privatkunde")
                        .Add("AktVariante", "AktVariante")
                        .Add("HStadtteil", "HStadtteil")
                        .Add("Kostenstelle", "Kostenstelle")
                        .Add("ObjektwertPlan", "ObjektwertPlan")
                        .Add("KurztextWV", "KurztextWV")
                        .Add("LieferDatum", "LieferDatum")
                        .Add("AnschreibenDeckblattAuftragsbest", "AnschreibenDeckblattAuftragsbest")
                        .Add("AngebotGueltigDatum", "AngebotGueltigDatum")
                        .Add("MareonUNR", "MareonUNR")
                        .Add("MareonSubUNR", "MareonSubUNR")
                        .Add("MareonPN", "MareonPN")
                        .Add("MareonSchaetzkosten", "MareonSchaetzkosten")
                        .Add("MareonChangeDate", "MareonChangeDate")
                        .Add("MareonInvoiceNr", "MareonInvoiceNr")
                        .Add("MareonAuftragsart", "MareonAuftragsart")
                    End With
                End If
                Return _DBColumnMapping
            End Get

        End Property

        ''' <summary>
        ''' Companion-table map, where each key equals its column name. PrjNr2 is the column that
        ''' the select joins on and that Insert and Update match against the main project number.
        ''' RecordNr2 is selected but left out of inserts and updates.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping2() As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping2) Then
                    _DBColumnMapping2 = New Dictionary(Of String, String)
                    With _DBColumnMapping2
                        .Add("RecordNr2", "RecordNr2")
                        .Add("PrjNr2", "PrjNr2")
                        .Add("Synchronisierung", "Synchronisierung")
                        .Add("IstSynchronisiert", "IstSynchronisiert")
                        .Add("HEMail", "HEMail")
                        .Add("HMobil2", "HMobil2")
                        .Add("WartungPrjNr", "WartungPrjNr")
                        .Add("WartungsProjekt", "WartungsProjekt")
                        .Add("WartungsIntervall", "WartungsIntervall")
                        .Add("WartungsErinnerungTageVor", "WartungsErinnerungTageVor")
                        .Add("WartungFolgeDatum", "WartungFolgeDatum")
                        .Add("WartungAuftrNr", "WartungAuftrNr")
                        .Add("ArbAufDruckDatum", "ArbAufDruckDatum")
                        .Add("VarPrjSpez", "VarPrjSpez")
                    End With
                End If
                Return _DBColumnMapping2
            End Get

        End Property


        ''' <summary>
        ''' Database identifier passed as the first argument of every DA call in this class. It also
        ''' goes into GetTableName, which combines it with TableName or TableName2 into the table
        ''' text spliced into the SQL.
        ''' </summary>
        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Projek"
            End Get
        End Property
        ''' <summary>
        ''' Exposes the filter collection itself, so callers change the repository's behaviour by
        ''' adding or removing keys, as Delete does with the position repository. Entries must be
        ''' mapping keys such as PrjNr or Technischer_Leiter, not column names. An entry that
        ''' appears in neither map matches nothing and has no effect.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As Objectmodel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' String.IsNullOrEmpty treats the reset value String.Empty as not built, so the
                ' first read after a filter change rebuilds the text.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim builder As New StringBuilder
                    Dim pairs As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Count = 0 is tested first, so an empty filter means no restriction and
                        ' OrElse skips Contains. The same test appears in every builder and in
                        ' both parameter-dictionary methods, which keeps the SQL columns and the
                        ' supplied parameters in step.
                        If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains(kvp.Key)) Then
                            pairs.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is never written by the insert; Insert reads it back afterwards.
                    ' Remove returns False and changes nothing when the filter already left it
                    ' out.
                    pairs.Remove("RecordNr")
                    ' Values and Keys of the same dictionary enumerate in matching order, so the
                    ' n-th column and the n-th parameter always belong to the same mapping entry.
                    Dim dbColumns As List(Of String) = pairs.Values.ToList
                    Dim propNames As List(Of String) = pairs.Keys.ToList
                    ' Only the main table receives this insert; the companion row is handled
                    ' separately with SQLInsertString2.
                    builder.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' Each column name is wrapped in brackets so names with spaces stay single
                    ' identifiers. Joining with "], [" inside the outer brackets yields, for
                    ' example, ([PrjNr], [PrjSuchbegriff]).
                    builder.Append(" ([" & String.Join("], [", dbColumns) & "])")
                    ' Parameter names are the mapping keys with an @ in front, for example values
                    ' (@PrjNr, @PrjSuchbegriff), matching the keys of the parameter dictionary.
                    builder.Append(" values (@" & String.Join(", @", propNames) & ")")
                    _SQLInsertString = builder.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property


        ''' <summary>
        ''' Same construction for the companion table, using DBColumnMapping2 and TableName2 and
        ''' dropping RecordNr2. With an empty filter the column list includes PrjNr2, so the new row
        ''' gets the entity's PrjNr2 value as its link column. Insert and Update use this text only
        ''' after finding no companion row for the project number.
        ''' </summary>
        Private ReadOnly Property SQLInsertString2 As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString2) Then
                    Dim builder As New StringBuilder
                    Dim pairs As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping2
                        If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains(kvp.Key)) Then
                            pairs.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr2 is not written; Insert reads it back after the companion step.
                    pairs.Remove("RecordNr2")
                    Dim dbColumns As List(Of String) = pairs.Values.ToList
                    Dim propNames As List(Of String) = pairs.Keys.ToList
                    builder.Append("insert into " & DA.GetTableName(DBName, TableName2))
                    builder.Append(" ([" & String.Join("], [", dbColumns) & "])")
                    builder.Append(" values (@" & String.Join(", @", propNames) & ")")
                    _SQLInsertString2 = builder.ToString
                End If
                Return _SQLInsertString2
            End Get
        End Property

        ''' <summary>
        ''' Builds one select over both tables. Each chosen main column becomes PrjVor.[col] as
        ''' [PrjVor&lt;key&gt;], and each chosen companion column becomes PrjVor2.[col] as
        ''' [PrjVor2&lt;key&gt;]. Example with the filter {PrjNr, HEMail}: select PrjVor.[PrjNr] as
        ''' [PrjVorPrjNr], PrjVor2.[HEMail] as [PrjVor2HEMail] from &lt;main&gt; as PrjVor left join
        ''' &lt;companion&gt; as PrjVor2 on PrjVor.PrjNr = PrjVor2.PrjNr2. The text has no where
        ''' clause; GetList appends the caller's clause.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim builder As New StringBuilder
                    Dim pairs As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains(kvp.Key)) Then
                            pairs.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' A single filter drives both tables, so a caller asks for main and companion
                    ' fields together by listing their keys in one collection.
                    Dim pairs2 As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping2
                        If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains(kvp.Key)) Then
                            pairs2.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    builder.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In pairs
                        ' The alias is the table alias followed by the key, which is exactly the
                        ' name CreateEntityFromDataReader searches for. If only one side changes,
                        ' the property is silently left unfilled rather than raising an error.
                        builder.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    For Each kvp As KeyValuePair(Of String, String) In pairs2
                        builder.Append(TableAlias2 & ".[" & kvp.Value & "] as [" & TableAlias2 & kvp.Key & "], ")
                    Next
                    ' Strips the trailing ", " left after the last column, so the list runs
                    ' straight into the from clause.
                    builder.Remove(builder.Length - 2, 2)
                    builder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    ' The left join keeps main rows that have no companion row. For those rows the
                    ' companion aliases are still in the result, carrying database nulls.
                    builder.Append(" left join " & DA.GetTableName(DBName, TableName2) & " as " & TableAlias2)
                    ' The join names PrjNr and PrjNr2 directly rather than through the mapping, so
                    ' it holds even when the filter leaves both columns out of the select list.
                    builder.Append(" on " & TableAlias & ".PrjNr = " & TableAlias2 & ".PrjNr2")
                    _SQLSelectString = builder.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim builder As New StringBuilder
                    Dim pairs As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains(kvp.Key)) Then
                            pairs.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    pairs.Remove("RecordNr")
                    builder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In pairs
                        ' Each column is set from the parameter named by its key, so the
                        ' dictionary sent with this text must hold every key left in pairs.
                        builder.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Cuts the final ", " so the set list ends cleanly before the where clause the
                    ' callers append.
                    builder.Remove(builder.Length - 2, 2)
                    _SQLUpdateString = builder.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString2 As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString2) Then
                    Dim builder As New StringBuilder
                    Dim pairs As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping2
                        If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains(kvp.Key)) Then
                            pairs.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    pairs.Remove("RecordNr2")
                    builder.Append("update " & DA.GetTableName(DBName, TableName2) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In pairs
                        builder.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    builder.Remove(builder.Length - 2, 2)
                    _SQLUpdateString2 = builder.ToString
                End If
                Return _SQLUpdateString2
            End Get
        End Property

        ''' <summary>
        ''' Alias of the main table in SQLSelectString and prefix of every main-table result alias.
        ''' The where clauses built in GetByPrjNr, GetByRecordNr, GetListByHNr and
        ''' GetListByPrjNrList also qualify their columns with it. It is Friend and Shared, so it is
        ''' reachable across the assembly without an instance.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return "PrjVor"
            End Get
        End Property

        ''' <summary>
        ''' Companion alias. Because it begins with PrjVor, only the exact name matching in
        ''' CreateEntityFromDataReader keeps an alias such as PrjVor2HEMail apart from the
        ''' main-table aliases.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias2 As String
            Get
                Return "PrjVor2"
            End Get
        End Property

        ''' <summary>
        ''' Logical name of the main table. DA.GetTableName turns it, together with DBName, into the
        ''' table text, and Delete and the write methods also build their own statements from it.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Vormaske"
            End Get
        End Property
        ''' <summary>
        ''' Logical name of the companion table, whose rows link to main rows through PrjNr2 and are
        ''' used by the join, the companion upsert and Delete.
        ''' </summary>
        Public Shared ReadOnly Property TableName2 As String
            Get
                Return "Vormaske2"
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Cacht SQL-Strings, deshalb die Strings immer löschen, wenn sich PropertiesFilter ändert!
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            ' Every add, remove, replace or reset of the filter arrives here, so the next read of
            ' each SQL property rebuilds it from the current filter. Example: after
            ' PropertiesFilter.Add("PrjNr") on an empty filter, SQLSelectString is rebuilt to
            ' select only PrjVor.[PrjNr]. The shared column maps are left alone because they do
            ' not depend on the filter.
            _SQLInsertString = String.Empty
            _SQLInsertString2 = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
            _SQLUpdateString2 = String.Empty
        End Sub

        ''' <summary>
        ''' Stores the data-access object and subscribes to changes of the filter collection that
        ''' belongs to this instance.
        ''' </summary>
        Public Sub New(ByVal pDA As DataAccess)
            _DA = pDA
            ' Removing the handler before adding it leaves exactly one subscription; on the fresh
            ' collection of a new instance, the removal finds nothing to remove.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub


        ''' <summary>
        ''' Kapselt die Entity-Erzeugung aus einem Reader
        ''' </summary>
        ''' <param name="pDataReader"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As PrjVormaske

            ' Reads the result's column names once into a list. Each property below is set only if
            ' its alias is found, so selects narrowed by PropertiesFilter still map, and
            ' unselected properties keep the values a new PrjVormaske starts with. List.IndexOf
            ' compares exactly and case-sensitively. The method uses only the aliases, not the
            ' instance filter, which is why it can be Shared.
            Dim allCols As List(Of String) = (From x In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(x)).ToList
            Dim index As Integer
            ' A new entity is built for every call, so nothing carries over from a previously read
            ' row.
            Dim out As New PrjVormaske
            With out
                ' Every block follows one pattern: look up TableAlias plus the key, and if the
                ' alias is present, convert the value with the DataAccess helper that fits the
                ' property's type (CInt, CStr, CDate, CDbl or CBool) and assign it.
                index = allCols.IndexOf(TableAlias & "RecordNr")
                If index >= 0 Then
                    .RecordNr = DataAccess.CInt(pDataReader(index))
                End If
                ' Entity property names can differ from the keys. The PrjNr column fills PrjRepNr,
                ' and PrjSuchbegriff, PrjBezeichnung, PrjEDatum, PrjEName, PrjBDatum and PrjBName
                ' below fill properties without the Prj prefix.
                index = allCols.IndexOf(TableAlias & "PrjNr")
                If index >= 0 Then
                    .PrjRepNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PrjSuchbegriff")
                If index >= 0 Then
                    .Suchbegriff = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PrjBezeichnung")
                If index >= 0 Then
                    .Bezeichnung = DataAccess.CStr(pDataReader(index))
                End If
                ' PrjEDatum and PrjBDatum are converted with DataAccess.CDate, while the name
                ' fields around them use CStr.
                index = allCols.IndexOf(TableAlias & "PrjEDatum")
                If index >= 0 Then
                    .EDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PrjEName")
                If index >= 0 Then
                    .EName = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PrjBDatum")
                If index >= 0 Then
                    .BDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PrjBName")
                If index >= 0 Then
                    .BName = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Status")
                If index >= 0 Then
                    .Status = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Erledigt")
                If index >= 0 Then
                    .Erledigt = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Lohngruppe")
                If index >= 0 Then
                    .Lohngruppe = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Materialgruppe")
                If index >= 0 Then
                    .Materialgruppe = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Fremdgruppe")
                If index >= 0 Then
                    .Fremdgruppe = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HNr")
                If index >= 0 Then
                    .HNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HAnrede")
                If index >= 0 Then
                    .HAnrede = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HName1")
                If index >= 0 Then
                    .HName1 = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HName2")
                If index >= 0 Then
                    .HName2 = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HName3")
                If index >= 0 Then
                    .HName3 = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HName4")
                If index >= 0 Then
                    .HName4 = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HStraße")
                If index >= 0 Then
                    .HStraße = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HNKZ")
                If index >= 0 Then
                    .HNKZ = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HPLZ")
                If index >= 0 Then
                    .HPLZ = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HOrt")
                If index >= 0 Then
                    .HOrt = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HTelefon")
                If index >= 0 Then
                    .HTelefon = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HFax")
                If index >= 0 Then
                    .HFax = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HMobil")
                If index >= 0 Then
                    .HMobil = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "BNr")
                If index >= 0 Then
                    .BNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "BAdresse")
                If index >= 0 Then
                    .BAdresse = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AngebotAdresse")
                If index >= 0 Then
                    .AngebotAdresse = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "RechnungsAdresse")
                If index >= 0 Then
                    .RechnungsAdresse = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ArchAdresse")
                If index >= 0 Then
                    .ArchAdresse = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AufbestAdresse")
                If index >= 0 Then
                    .AufbestAdresse = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Bestellzeichen")
                If index >= 0 Then
                    .Bestellzeichen = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnschreibenAngebot")
                If index >= 0 Then
                    .AnschreibenAngebot = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "SchlußtextAngebot")
                If index >= 0 Then
                    .SchlußtextAngebot = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnschreibenAuftragsbest")
                If index >= 0 Then
                    .AnschreibenAuftragsbest = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "SchlußtextAuftragsbest")
                If index >= 0 Then
                    .SchlußtextAuftragsbest = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnschreibenRechnung")
                If index >= 0 Then
                    .AnschreibenRechnung = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "SchlußtextRechnung")
                If index >= 0 Then
                    .SchlußtextRechnung = DataAccess.CStr(pDataReader(index))
                End If
                ' MWSt is read as Double through DataAccess.CDbl, as are Endwert, ZBedSkonto and
                ' the other decimal fields further down.
                index = allCols.IndexOf(TableAlias & "MWSt")
                If index >= 0 Then
                    .MWSt = DataAccess.CDbl(pDataReader(index))
                End If
                ' Werbezeilen1 and Werbezeilen2 are read as Boolean through DataAccess.CBool.
                index = allCols.IndexOf(TableAlias & "Werbezeilen1")
                If index >= 0 Then
                    .Werbezeilen1 = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Werbezeilen2")
                If index >= 0 Then
                    .Werbezeilen2 = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Endwert")
                If index >= 0 Then
                    .Endwert = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "RechnungsNr")
                If index >= 0 Then
                    .RechnungsNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "RechnungsDatum")
                If index >= 0 Then
                    .RechnungsDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GutschriftNr")
                If index >= 0 Then
                    .GutschriftNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ZBedSkontoZeit")
                If index >= 0 Then
                    .ZBedSkontoZeit = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ZBedSkonto")
                If index >= 0 Then
                    .ZBedSkonto = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ZBedFrist")
                If index >= 0 Then
                    .ZBedFrist = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ZBedText")
                If index >= 0 Then
                    .ZBedText = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "LBed")
                If index >= 0 Then
                    .LBed = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AuszuführendeArbeiten")
                If index >= 0 Then
                    .AuszuführendeArbeiten = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Lieferung")
                If index >= 0 Then
                    .Lieferung = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Material")
                If index >= 0 Then
                    .Material = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Zeit")
                If index >= 0 Then
                    .Zeit = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Bemerkung")
                If index >= 0 Then
                    .Bemerkung = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Fahrtpauschale")
                If index >= 0 Then
                    .Fahrtpauschale = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PosStart")
                If index >= 0 Then
                    .PosStart = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "PosErhöhen")
                If index >= 0 Then
                    .PosErhöhen = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "TitelStart")
                If index >= 0 Then
                    .TitelStart = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "TitelErhöhen")
                If index >= 0 Then
                    .TitelErhöhen = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GewerkStart")
                If index >= 0 Then
                    .GewerkStart = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GewerkErhöhen")
                If index >= 0 Then
                    .GewerkErhöhen = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "LosStart")
                If index >= 0 Then
                    .LosStart = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "LosErhöhen")
                If index >= 0 Then
                    .LosErhöhen = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AutoNr")
                If index >= 0 Then
                    .AutoNr = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GAEBIMPOFile")
                If index >= 0 Then
                    .GAEBIMPOFile = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Wiedervorlage")
                If index >= 0 Then
                    .Wiedervorlage = DataAccess.CDate(pDataReader(index))
                End If
                ' The alias carries the key Technischer_Leiter, while the select reads the column
                ' [Technischer Leiter], so the underscore form is the one searched for here.
                index = allCols.IndexOf(TableAlias & "Technischer_Leiter")
                If index >= 0 Then
                    .Technischer_Leiter = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Projektart")
                If index >= 0 Then
                    .Projektart = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Auftragseingang")
                If index >= 0 Then
                    .Auftragseingang = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AusführungGeplantVon")
                If index >= 0 Then
                    .AusführungGeplantVon = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AusführungGeplantBis")
                If index >= 0 Then
                    .AusführungGeplantBis = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AbnahmeAm")
                If index >= 0 Then
                    .AbnahmeAm = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AusführungIstVon")
                If index >= 0 Then
                    .AusführungIstVon = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AusführungIstBis")
                If index >= 0 Then
                    .AusführungIstBis = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Volumen")
                If index >= 0 Then
                    .Volumen = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Angebotsabgabe")
                If index >= 0 Then
                    .Angebotsabgabe = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Zuschlagsfrist")
                If index >= 0 Then
                    .Zuschlagsfrist = DataAccess.CDate(pDataReader(index))
                End If
                ' Wetterabhängig is converted with CInt, not CBool, as are Privatkunde and
                ' KorrekturNotwendig further down. If the entity types change, these conversions
                ' and the parameter values have to change with them.
                index = allCols.IndexOf(TableAlias & "Wetterabhängig")
                If index >= 0 Then
                    .Wetterabhängig = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "DruckNotizAngebot")
                If index >= 0 Then
                    .DruckNotizAngebot = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "DruckNotizAuftragsbest")
                If index >= 0 Then
                    .DruckNotizAuftragsbest = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "DruckNotizRechnung")
                If index >= 0 Then
                    .DruckNotizRechnung = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AuslBetrag")
                If index >= 0 Then
                    .AuslBetrag = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AuslBerechnung")
                If index >= 0 Then
                    .AuslBerechnung = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "LohnMatgruppenausLV")
                If index >= 0 Then
                    .LohnMatgruppenausLV = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Sachbearbeiter")
                If index >= 0 Then
                    .Sachbearbeiter = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Rundung")
                If index >= 0 Then
                    .Rundung = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Streckenpreis")
                If index >= 0 Then
                    .Streckenpreis = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "DBVersion")
                If index >= 0 Then
                    .DBVersion = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "KorrekturNotwendig")
                If index >= 0 Then
                    .KorrekturNotwendig = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Gebäudebezeichnung")
                If index >= 0 Then
                    .Gebäudebezeichnung = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Verfügungsbetrag")
                If index >= 0 Then
                    .Verfügungsbetrag = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "SAPAngebotsNr")
                If index >= 0 Then
                    .SAPAngebotsNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnsprechpartnerNr")
                If index >= 0 Then
                    .AnsprechpartnerNr = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Kontierungsobjekt")
                If index >= 0 Then
                    .Kontierungsobjekt = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "LetztenPreisVerwenden")
                If index >= 0 Then
                    .LetztenPreisVerwenden = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Musterprojekt")
                If index >= 0 Then
                    .Musterprojekt = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Gebäudetyp")
                If index >= 0 Then
                    .Gebäudetyp = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ProjektGesperrt")
                If index >= 0 Then
                    .ProjektGesperrt = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ZeitZuschlag")
                If index >= 0 Then
                    .ZeitZuschlag = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Projektgruppe")
                If index >= 0 Then
                    .Projektgruppe = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GewaehrleistungProz")
                If index >= 0 Then
                    .GewaehrleistungProz = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GewaehrleistungBez")
                If index >= 0 Then
                    .GewaehrleistungBez = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "GewaehrleistungDatum")
                If index >= 0 Then
                    .GewaehrleistungDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonJobERP")
                If index >= 0 Then
                    .MareonJobERP = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonEP")
                If index >= 0 Then
                    .MareonEP = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnschreibenDeckblattAngebot")
                If index >= 0 Then
                    .AnschreibenDeckblattAngebot = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnschreibenDeckblattRechnung")
                If index >= 0 Then
                    .AnschreibenDeckblattRechnung = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Privatkunde")
                If index >= 0 Then
                    .Privatkunde = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AktVariante")
                If index >= 0 Then
                    .AktVariante = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "HStadtteil")
                If index >= 0 Then
                    .HStadtteil = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "Kostenstelle")
                If index >= 0 Then
                    .Kostenstelle = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "ObjektwertPlan")
                If index >= 0 Then
                    .ObjektwertPlan = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "KurztextWV")
                If index >= 0 Then
                    .KurztextWV = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "LieferDatum")
                If index >= 0 Then
                    .LieferDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AnschreibenDeckblattAuftragsbest")
                If index >= 0 Then
                    .AnschreibenDeckblattAuftragsbest = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "AngebotGueltigDatum")
                If index >= 0 Then
                    .AngebotGueltigDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonUNR")
                If index >= 0 Then
                    .MareonUNR = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonSubUNR")
                If index >= 0 Then
                    .MareonSubUNR = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonPN")
                If index >= 0 Then
                    .MareonPN = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonSchaetzkosten")
                If index >= 0 Then
                    .MareonSchaetzkosten = DataAccess.CDbl(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonChangeDate")
                If index >= 0 Then
                    .MareonChangeDate = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonInvoiceNr")
                If index >= 0 Then
                    .MareonInvoiceNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias & "MareonAuftragsart")
                If index >= 0 Then
                    .MareonAuftragsart = DataAccess.CInt(pDataReader(index))
                End If

                ' Companion-table fields are looked up under TableAlias2. Because of the left
                ' join, these aliases exist whenever the filter selects them, even for main rows
                ' without a companion row; the DataAccess conversion helpers decide what such
                ' nulls become.
                index = allCols.IndexOf(TableAlias2 & "RecordNr2")
                If index >= 0 Then
                    .RecordNr2 = DataAccess.CInt(pDataReader(index))
                End If
                ' PrjNr2 is read separately from PrjRepNr, so after a read the entity carries both
                ' the main project number and the companion link value.
                index = allCols.IndexOf(TableAlias2 & "PrjNr2")
                If index >= 0 Then
                    .PrjNr2 = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "Synchronisierung")
                If index >= 0 Then
                    .Synchronisierung = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "IstSynchronisiert")
                If index >= 0 Then
                    .IstSynchronisiert = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "HEMail")
                If index >= 0 Then
                    .HEMail = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "HMobil2")
                If index >= 0 Then
                    .HMobil2 = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "WartungPrjNr")
                If index >= 0 Then
                    .WartungPrjNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "WartungsProjekt")
                If index >= 0 Then
                    .WartungsProjekt = DataAccess.CBool(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "WartungsIntervall")
                If index >= 0 Then
                    .WartungsIntervall = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "WartungsErinnerungTageVor")
                If index >= 0 Then
                    .WartungsErinnerungTageVor = DataAccess.CInt(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "WartungFolgeDatum")
                If index >= 0 Then
                    .WartungFolgeDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "WartungAuftrNr")
                If index >= 0 Then
                    .WartungAuftrNr = DataAccess.CStr(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "ArbAufDruckDatum")
                If index >= 0 Then
                    .ArbAufDruckDatum = DataAccess.CDate(pDataReader(index))
                End If
                index = allCols.IndexOf(TableAlias2 & "VarPrjSpez")
                If index >= 0 Then
                    .VarPrjSpez = DataAccess.CBool(pDataReader(index))
                End If

            End With
            ' The reader is only read here, never advanced or closed, so the caller stays in
            ' charge of row iteration and disposal.
            Return out
        End Function

        ''' <summary>
        ''' Kapselt die Erzeugung der Parameter-Collection aus einer Entity
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CreateParamsDictFromEntity(ByVal pEntity As PrjVormaske) As Dictionary(Of String, Object)
            ' Builds the parameters for SQLInsertString and SQLUpdateString. Each key matches an
            ' @-parameter the builders emit, and the same filter test decides inclusion, which
            ' keeps the parameter set aligned with the narrowed SQL text.
            Dim out As New Dictionary(Of String, Object)
            With out
                ' RecordNr is added like any other field. Insert removes it, and Update removes it
                ' and then adds it back for its where clause.
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("RecordNr")) Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                ' Values come from entity properties whose names may differ from the key: PrjNr is
                ' bound from PrjRepNr, PrjSuchbegriff from Suchbegriff, and likewise for the other
                ' Prj-prefixed keys.
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjNr")) Then
                    .Add("PrjNr", pEntity.PrjRepNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjSuchbegriff")) Then
                    .Add("PrjSuchbegriff", pEntity.Suchbegriff)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjBezeichnung")) Then
                    .Add("PrjBezeichnung", pEntity.Bezeichnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjEDatum")) Then
                    .Add("PrjEDatum", pEntity.EDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjEName")) Then
                    .Add("PrjEName", pEntity.EName)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjBDatum")) Then
                    .Add("PrjBDatum", pEntity.BDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjBName")) Then
                    .Add("PrjBName", pEntity.BName)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Status")) Then
                    .Add("Status", pEntity.Status)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Erledigt")) Then
                    .Add("Erledigt", pEntity.Erledigt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Lohngruppe")) Then
                    .Add("Lohngruppe", pEntity.Lohngruppe)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Materialgruppe")) Then
                    .Add("Materialgruppe", pEntity.Materialgruppe)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Fremdgruppe")) Then
                    .Add("Fremdgruppe", pEntity.Fremdgruppe)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HNr")) Then
                    .Add("HNr", pEntity.HNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HAnrede")) Then
                    .Add("HAnrede", pEntity.HAnrede)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HName1")) Then
                    .Add("HName1", pEntity.HName1)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HName2")) Then
                    .Add("HName2", pEntity.HName2)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HName3")) Then
                    .Add("HName3", pEntity.HName3)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HName4")) Then
                    .Add("HName4", pEntity.HName4)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HStraße")) Then
                    .Add("HStraße", pEntity.HStraße)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HNKZ")) Then
                    .Add("HNKZ", pEntity.HNKZ)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HPLZ")) Then
                    .Add("HPLZ", pEntity.HPLZ)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HOrt")) Then
                    .Add("HOrt", pEntity.HOrt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HTelefon")) Then
                    .Add("HTelefon", pEntity.HTelefon)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HFax")) Then
                    .Add("HFax", pEntity.HFax)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HMobil")) Then
                    .Add("HMobil", pEntity.HMobil)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("BNr")) Then
                    .Add("BNr", pEntity.BNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("BAdresse")) Then
                    .Add("BAdresse", pEntity.BAdresse)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AngebotAdresse")) Then
                    .Add("AngebotAdresse", pEntity.AngebotAdresse)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("RechnungsAdresse")) Then
                    .Add("RechnungsAdresse", pEntity.RechnungsAdresse)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ArchAdresse")) Then
                    .Add("ArchAdresse", pEntity.ArchAdresse)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AufbestAdresse")) Then
                    .Add("AufbestAdresse", pEntity.AufbestAdresse)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Bestellzeichen")) Then
                    .Add("Bestellzeichen", pEntity.Bestellzeichen)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnschreibenAngebot")) Then
                    .Add("AnschreibenAngebot", pEntity.AnschreibenAngebot)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("SchlußtextAngebot")) Then
                    .Add("SchlußtextAngebot", pEntity.SchlußtextAngebot)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnschreibenAuftragsbest")) Then
                    .Add("AnschreibenAuftragsbest", pEntity.AnschreibenAuftragsbest)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("SchlußtextAuftragsbest")) Then
                    .Add("SchlußtextAuftragsbest", pEntity.SchlußtextAuftragsbest)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnschreibenRechnung")) Then
                    .Add("AnschreibenRechnung", pEntity.AnschreibenRechnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("SchlußtextRechnung")) Then
                    .Add("SchlußtextRechnung", pEntity.SchlußtextRechnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MWSt")) Then
                    .Add("MWSt", pEntity.MWSt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Werbezeilen1")) Then
                    .Add("Werbezeilen1", pEntity.Werbezeilen1)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Werbezeilen2")) Then
                    .Add("Werbezeilen2", pEntity.Werbezeilen2)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Endwert")) Then
                    .Add("Endwert", pEntity.Endwert)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("RechnungsNr")) Then
                    .Add("RechnungsNr", pEntity.RechnungsNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("RechnungsDatum")) Then
                    .Add("RechnungsDatum", pEntity.RechnungsDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GutschriftNr")) Then
                    .Add("GutschriftNr", pEntity.GutschriftNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ZBedSkontoZeit")) Then
                    .Add("ZBedSkontoZeit", pEntity.ZBedSkontoZeit)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ZBedSkonto")) Then
                    .Add("ZBedSkonto", pEntity.ZBedSkonto)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ZBedFrist")) Then
                    .Add("ZBedFrist", pEntity.ZBedFrist)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ZBedText")) Then
                    .Add("ZBedText", pEntity.ZBedText)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("LBed")) Then
                    .Add("LBed", pEntity.LBed)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AuszuführendeArbeiten")) Then
                    .Add("AuszuführendeArbeiten", pEntity.AuszuführendeArbeiten)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Lieferung")) Then
                    .Add("Lieferung", pEntity.Lieferung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Material")) Then
                    .Add("Material", pEntity.Material)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Zeit")) Then
                    .Add("Zeit", pEntity.Zeit)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Bemerkung")) Then
                    .Add("Bemerkung", pEntity.Bemerkung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Fahrtpauschale")) Then
                    .Add("Fahrtpauschale", pEntity.Fahrtpauschale)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PosStart")) Then
                    .Add("PosStart", pEntity.PosStart)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PosErhöhen")) Then
                    .Add("PosErhöhen", pEntity.PosErhöhen)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("TitelStart")) Then
                    .Add("TitelStart", pEntity.TitelStart)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("TitelErhöhen")) Then
                    .Add("TitelErhöhen", pEntity.TitelErhöhen)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GewerkStart")) Then
                    .Add("GewerkStart", pEntity.GewerkStart)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GewerkErhöhen")) Then
                    .Add("GewerkErhöhen", pEntity.GewerkErhöhen)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("LosStart")) Then
                    .Add("LosStart", pEntity.LosStart)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("LosErhöhen")) Then
                    .Add("LosErhöhen", pEntity.LosErhöhen)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AutoNr")) Then
                    .Add("AutoNr", pEntity.AutoNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GAEBIMPOFile")) Then
                    .Add("GAEBIMPOFile", pEntity.GAEBIMPOFile)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Wiedervorlage")) Then
                    .Add("Wiedervorlage", pEntity.Wiedervorlage)
                End If
                ' The parameter name keeps the underscore and pairs with the column [Technischer
                ' Leiter] in the insert and set lists.
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Technischer_Leiter")) Then
                    .Add("Technischer_Leiter", pEntity.Technischer_Leiter)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Projektart")) Then
                    .Add("Projektart", pEntity.Projektart)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Auftragseingang")) Then
                    .Add("Auftragseingang", pEntity.Auftragseingang)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AusführungGeplantVon")) Then
                    .Add("AusführungGeplantVon", pEntity.AusführungGeplantVon)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AusführungGeplantBis")) Then
                    .Add("AusführungGeplantBis", pEntity.AusführungGeplantBis)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AbnahmeAm")) Then
                    .Add("AbnahmeAm", pEntity.AbnahmeAm)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AusführungIstVon")) Then
                    .Add("AusführungIstVon", pEntity.AusführungIstVon)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AusführungIstBis")) Then
                    .Add("AusführungIstBis", pEntity.AusführungIstBis)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Volumen")) Then
                    .Add("Volumen", pEntity.Volumen)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Angebotsabgabe")) Then
                    .Add("Angebotsabgabe", pEntity.Angebotsabgabe)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Zuschlagsfrist")) Then
                    .Add("Zuschlagsfrist", pEntity.Zuschlagsfrist)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Wetterabhängig")) Then
                    .Add("Wetterabhängig", pEntity.Wetterabhängig)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("DruckNotizAngebot")) Then
                    .Add("DruckNotizAngebot", pEntity.DruckNotizAngebot)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("DruckNotizAuftragsbest")) Then
                    .Add("DruckNotizAuftragsbest", pEntity.DruckNotizAuftragsbest)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("DruckNotizRechnung")) Then
                    .Add("DruckNotizRechnung", pEntity.DruckNotizRechnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AuslBetrag")) Then
                    .Add("AuslBetrag", pEntity.AuslBetrag)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AuslBerechnung")) Then
                    .Add("AuslBerechnung", pEntity.AuslBerechnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("LohnMatgruppenausLV")) Then
                    .Add("LohnMatgruppenausLV", pEntity.LohnMatgruppenausLV)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Sachbearbeiter")) Then
                    .Add("Sachbearbeiter", pEntity.Sachbearbeiter)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Rundung")) Then
                    .Add("Rundung", pEntity.Rundung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Streckenpreis")) Then
                    .Add("Streckenpreis", pEntity.Streckenpreis)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("DBVersion")) Then
                    .Add("DBVersion", pEntity.DBVersion)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("KorrekturNotwendig")) Then
                    .Add("KorrekturNotwendig", pEntity.KorrekturNotwendig)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Gebäudebezeichnung")) Then
                    .Add("Gebäudebezeichnung", pEntity.Gebäudebezeichnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Verfügungsbetrag")) Then
                    .Add("Verfügungsbetrag", pEntity.Verfügungsbetrag)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("SAPAngebotsNr")) Then
                    .Add("SAPAngebotsNr", pEntity.SAPAngebotsNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnsprechpartnerNr")) Then
                    .Add("AnsprechpartnerNr", pEntity.AnsprechpartnerNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Kontierungsobjekt")) Then
                    .Add("Kontierungsobjekt", pEntity.Kontierungsobjekt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("LetztenPreisVerwenden")) Then
                    .Add("LetztenPreisVerwenden", pEntity.LetztenPreisVerwenden)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Musterprojekt")) Then
                    .Add("Musterprojekt", pEntity.Musterprojekt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Gebäudetyp")) Then
                    .Add("Gebäudetyp", pEntity.Gebäudetyp)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ProjektGesperrt")) Then
                    .Add("ProjektGesperrt", pEntity.ProjektGesperrt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ZeitZuschlag")) Then
                    .Add("ZeitZuschlag", pEntity.ZeitZuschlag)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Projektgruppe")) Then
                    .Add("Projektgruppe", pEntity.Projektgruppe)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GewaehrleistungProz")) Then
                    .Add("GewaehrleistungProz", pEntity.GewaehrleistungProz)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GewaehrleistungBez")) Then
                    .Add("GewaehrleistungBez", pEntity.GewaehrleistungBez)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("GewaehrleistungDatum")) Then
                    .Add("GewaehrleistungDatum", pEntity.GewaehrleistungDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonJobERP")) Then
                    .Add("MareonJobERP", pEntity.MareonJobERP)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonEP")) Then
                    .Add("MareonEP", pEntity.MareonEP)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnschreibenDeckblattAngebot")) Then
                    .Add("AnschreibenDeckblattAngebot", pEntity.AnschreibenDeckblattAngebot)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnschreibenDeckblattRechnung")) Then
                    .Add("AnschreibenDeckblattRechnung", pEntity.AnschreibenDeckblattRechnung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Privatkunde")) Then
                    .Add("Privatkunde", pEntity.Privatkunde)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AktVariante")) Then
                    .Add("AktVariante", pEntity.AktVariante)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HStadtteil")) Then
                    .Add("HStadtteil", pEntity.HStadtteil)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Kostenstelle")) Then
                    .Add("Kostenstelle", pEntity.Kostenstelle)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ObjektwertPlan")) Then
                    .Add("ObjektwertPlan", pEntity.ObjektwertPlan)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("KurztextWV")) Then
                    .Add("KurztextWV", pEntity.KurztextWV)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("LieferDatum")) Then
                    .Add("LieferDatum", pEntity.LieferDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AnschreibenDeckblattAuftragsbest")) Then
                    .Add("AnschreibenDeckblattAuftragsbest", pEntity.AnschreibenDeckblattAuftragsbest)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("AngebotGueltigDatum")) Then
                    .Add("AngebotGueltigDatum", pEntity.AngebotGueltigDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonUNR")) Then
                    .Add("MareonUNR", pEntity.MareonUNR)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonSubUNR")) Then
                    .Add("MareonSubUNR", pEntity.MareonSubUNR)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonPN")) Then
                    .Add("MareonPN", pEntity.MareonPN)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonSchaetzkosten")) Then
                    .Add("MareonSchaetzkosten", pEntity.MareonSchaetzkosten)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonChangeDate")) Then
                    .Add("MareonChangeDate", pEntity.MareonChangeDate)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonInvoiceNr")) Then
                    .Add("MareonInvoiceNr", pEntity.MareonInvoiceNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("MareonAuftragsart")) Then
                    .Add("MareonAuftragsart", pEntity.MareonAuftragsart)
                End If

            End With
            ' No value is converted here; the property values go to DA as they are, together with
            ' the SQL text.
            Return out
        End Function

        ''' <summary>
        ''' Kapselt die Erzeugung der Parameter-Collection aus einer Entity
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CreateParamsDictFromEntity2(ByVal pEntity As PrjVormaske) As Dictionary(Of String, Object)
            ' Companion-table counterpart, whose keys match SQLInsertString2 and SQLUpdateString2.
            ' Insert and Update also use it as a probe: if it holds no key, or only RecordNr2, the
            ' companion table is left untouched.
            Dim out As New Dictionary(Of String, Object)
            With out

                ' RecordNr2 is included when the filter allows it, but both write paths remove it
                ' before running SQL, so the companion key is never written.
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("RecordNr2")) Then
                    .Add("RecordNr2", pEntity.RecordNr2)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("PrjNr2")) Then
                    ' PrjNr2 is bound from the entity's own PrjNr2 property, not from PrjRepNr, so
                    ' an inserted companion row stores whatever link value the entity carries.
                    .Add("PrjNr2", pEntity.PrjNr2)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("Synchronisierung")) Then
                    .Add("Synchronisierung", pEntity.Synchronisierung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("IstSynchronisiert")) Then
                    .Add("IstSynchronisiert", pEntity.IstSynchronisiert)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HEMail")) Then
                    .Add("HEMail", pEntity.HEMail)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("HMobil2")) Then
                    .Add("HMobil2", pEntity.HMobil2)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("WartungPrjNr")) Then
                    .Add("WartungPrjNr", pEntity.WartungPrjNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("WartungsProjekt")) Then
                    .Add("WartungsProjekt", pEntity.WartungsProjekt)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("WartungsIntervall")) Then
                    .Add("WartungsIntervall", pEntity.WartungsIntervall)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("WartungsErinnerungTageVor")) Then
                    .Add("WartungsErinnerungTageVor", pEntity.WartungsErinnerungTageVor)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("WartungFolgeDatum")) Then
                    .Add("WartungFolgeDatum", pEntity.WartungFolgeDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("WartungAuftrNr")) Then
                    .Add("WartungAuftrNr", pEntity.WartungAuftrNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("ArbAufDruckDatum")) Then
                    .Add("ArbAufDruckDatum", pEntity.ArbAufDruckDatum)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse (Me.PropertiesFilter.Contains("VarPrjSpez")) Then
                    .Add("VarPrjSpez", pEntity.VarPrjSpez)
                End If


            End With
            ' Callers add the PrjNr parameter themselves when their where clause needs the main
            ' project number.
            Return out
        End Function

        ''' <summary>
        ''' Löscht einen Datensatz aus [Vormaske]
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <remarks></remarks>
        Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            ' Removes one project record and its dependent data and reports failures through
            ' prefstrErrMsg instead of throwing. The message is cleared first, so an empty value
            ' after the call means success.
            prefstrErrMsg = ""
            Try
                Dim sql As String
                Dim dic As Dictionary(Of String, Object)

                'TransactionScope in OnDemand durch daten von auswahlfenster sind die transaction zu lange offen durch User interaktion
                Dim mstrPrjNr As String
                ' Reads the project number before the scope opens. That number keys the synchro
                ' entries, the positions and the companion row deleted below.
                sql = "select PrjNr from " & DA.GetTableName(DBName, TableName) & " where RecordNr = @RecordNr"
                ' One dictionary serves the lookup and both deletes. It is cleared before each new
                ' statement so earlier parameters are not sent along.
                dic = New Dictionary(Of String, Object)
                dic.Add("RecordNr", pintRecordNr)
                ' The converted value is used unchanged as the key for every dependent delete that
                ' follows.
                mstrPrjNr = DataAccess.CStr(DA.DBScalar(DBName, sql, dic))

                ' Everything from here to Complete runs in one scope. Each early Exit Sub leaves
                ' the Using block without calling Complete, and the message set by the failing
                ' step stays in prefstrErrMsg for the caller.
                Using tx As ITransactionScope = TransactionScopeFactory.CreateScope

                    Dim gclsXCCGSRep As New TeltaLiaCloudGlobalSynchroRepository(DA)
                    ' Deletes synchro entries whose reference is the enum member name plus a space
                    ' and the project number, for example "Projekt P-100" for project P-100,
                    ' restricted to the value DA.GetFirmenNrFromView returns for DBName. It shares
                    ' prefstrErrMsg, so a failure there stops the whole deletion.
                    gclsXCCGSRep.DeleteByBezugAufFirmenNr(Common.VB.Data.Entities.EnumBezug.Projekt.ToString & " " & mstrPrjNr, DA.GetFirmenNrFromView(DBName), prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Exit Sub
                    End If

                    'PrjR Positionen löschen
                    Dim gclsRPRep As New ProjektPositionRepository(DA)
                    ' Only RecordNr and PrjNr go into the position repository's filter, the two
                    ' values this loop works with.
                    gclsRPRep.PropertiesFilter.Add("RecordNr")
                    gclsRPRep.PropertiesFilter.Add("PrjNr")

                    ' Positions are fetched by project number and then deleted one at a time
                    ' through that repository's own Delete, so whatever that method does for each
                    ' position runs here too.
                    Dim ProjektPositionen As List(Of ProjektPosition) = gclsRPRep.GetListByPrjNr(mstrPrjNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Exit Sub
                    End If
                    For Each gobjPosi As ProjektPosition In ProjektPositionen
                        gclsRPRep.Delete(gobjPosi.RecordNr, prefstrErrMsg) ' autogenerierte löschen!
                        ' The first failing position stops both the loop and the deletion, leaving
                        ' the scope uncompleted.
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Exit Sub
                        End If
                    Next

                    ' An empty project number skips the companion delete, so an empty key is never
                    ' used to match companion rows.
                    If Not String.IsNullOrEmpty(mstrPrjNr) Then
                        sql = "delete from " & DA.GetTableName(DBName, TableName2) & " where [PrjNr2] = @PrjNr2"
                        dic.Clear()
                        dic.Add("PrjNr2", mstrPrjNr)
                        DA.DBNonQuery(DBName, sql, dic)
                    End If


                    ' The main row is deleted last, by its RecordNr, after all data keyed by its
                    ' project number.
                    sql = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                    dic.Clear()
                    dic.Add("RecordNr", pintRecordNr)
                    DA.DBNonQuery(DBName, sql, dic)

                    ' Reached only when every earlier step left prefstrErrMsg empty and threw
                    ' nothing.
                    tx.Complete()
                End Using

            Catch ex As Exception
                ' Exceptions from any step, inside or outside the scope, become the error message.
                ' By the time this runs, the Using block has already been left without Complete.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first record whose PrjNr matches, or Nothing when none matches or an error
        ''' occurs, with the reason in prefstrErrMsg.
        ''' </summary>
        Public Function GetByPrjNr(ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) As PrjVormaske
            Dim out As PrjVormaske = Nothing
            prefstrErrMsg = ""
            Try
                ' For an empty or Nothing number, the clause also accepts null columns. Example:
                ' pstrPrjNr = "" gives where (PrjVor.[PrjNr] = @PrjNr or PrjVor.[PrjNr] is null),
                ' while "P-100" gives where (PrjVor.[PrjNr] = @PrjNr).
                Dim where As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" _
                                    & (If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")"))
                Dim dicParams As New Dictionary(Of String, Object)
                ' The parameter is added in both cases because both forms of the clause reference
                ' @PrjNr.
                dicParams.Add("PrjNr", pstrPrjNr)
                ' GetList catches its own exceptions and returns an empty list, so a failed query
                ' usually ends here with Nothing and a message, not in the Catch below.
                Dim prjVormaskes As List(Of PrjVormaske) = GetList(where, dicParams, prefstrErrMsg)
                ' Several rows can match, and the query has no order by, so which row comes first
                ' is left to the database.
                If prjVormaskes.Count > 0 Then
                    out = prjVormaskes.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return out
        End Function

        ''' <summary>
        ''' Liest einen Datensatz [Vormaske] anhand seiner RecordNr
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As PrjVormaske
            Dim out As PrjVormaske = Nothing
            prefstrErrMsg = ""
            Try
                ' Filters on the main table's RecordNr. The first row returned is used, and the
                ' result is Nothing when the number is unknown or the query fails.
                Dim strWhere As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                ' Errors from the query land in prefstrErrMsg through GetList, and the empty list
                ' it then returns leaves out at Nothing.
                Dim out1 As List(Of PrjVormaske) = GetList(strWhere, dicParams, prefstrErrMsg)
                If out1.Count > 0 Then
                    out = out1.Item(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return out
        End Function

        ''' <summary>
        ''' Liest Entities [Vormaske] anhand eines Select-Statements, das um eine
        '''  Where- oder Order-Clause ergänzt werden kann.
        ''' </summary>
        ''' <param name="pstrAddSQL"></param>
        ''' <param name="pdicParams"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of PrjVormaske)
            ' Runs the cached select plus the caller's clause, appended after one space as raw
            ' SQL. The clause may hold a where, an order by or both, and it must use the PrjVor
            ' and PrjVor2 aliases. Example: GetByRecordNr passes where PrjVor.[RecordNr] =
            ' @RecordNr with RecordNr in the dictionary.
            Dim out As New List(Of PrjVormaske)
            prefstrErrMsg = ""
            Try
                Dim sql As String = SQLSelectString & " " & pstrAddSQL
                ' DA.DBSelect receives CreateEntityFromDataReader to build each item. Its result
                ' is cast to IEnumerable, and OfType keeps only PrjVormaske items, which also
                ' drops any Nothing entries.
                out = CType(DA.DBSelect(DBName, sql, pdicParams, AddressOf CreateEntityFromDataReader), IEnumerable).OfType(Of PrjVormaske).ToList
            Catch ex As Exception
                ' On failure the method returns the empty list created above along with the
                ' message, never Nothing.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return out
        End Function

        ''' <summary>
        ''' Liest alle Entities von [Vormaske]
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of PrjVormaske)
            ' An empty clause with Nothing for the parameters selects every main row joined with
            ' its companion rows, with the columns narrowed by PropertiesFilter.
            Dim out As List(Of PrjVormaske) = GetList("", Nothing, prefstrErrMsg)
            Return out
        End Function

        ''' <summary>
        ''' Liest die Entities [Vormaske], die auf die vorgegebene Entity verweisen.
        ''' </summary>
        ''' <param name="pstrHNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListByHNr(ByVal pstrHNr As String, ByRef prefstrErrMsg As String) As List(Of PrjVormaske)
            ' Uses the same null-tolerant pattern as GetByPrjNr, applied to HNr: an empty or
            ' Nothing value also matches rows whose HNr is null. Returns every match, or an empty
            ' list with a message on failure.
            prefstrErrMsg = ""
            Try
                Dim strWhere As String = "where (" & TableAlias & ".[HNr] = @HNr" _
                    & (If(String.IsNullOrEmpty(pstrHNr), " or " & TableAlias & ".[HNr] is null)", ")"))
                Dim dicParams As New Dictionary(Of String, Object)
                ' The parameter is always supplied because both forms of the clause use @HNr.
                dicParams.Add("HNr", pstrHNr)
                Dim out As List(Of PrjVormaske) = GetList(strWhere, dicParams, prefstrErrMsg)
                Return out
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                Return New List(Of PrjVormaske)
            End Try
        End Function

        ''' <summary>
        ''' Liest alle Entities anhand der übergebenen PrjNr-Liste.
        ''' </summary>
        ''' <param name="plisPrjNrList"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetListByPrjNrList(ByVal plisPrjNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of Common.VB.Data.Entities.PrjVormaske)
            ' Nothing is rejected before the Try, so this ArgumentNullException reaches the caller
            ' instead of being turned into prefstrErrMsg.
            If plisPrjNrList Is Nothing Then Throw New ArgumentNullException("plisPrjNrList")
            Dim result As List(Of Common.VB.Data.Entities.PrjVormaske)
            prefstrErrMsg = ""
            Try
                ' An empty list returns at once without a query, because the clause built below
                ' needs at least one term to form a valid condition.
                If plisPrjNrList.Count = 0 Then
                    result = New List(Of Common.VB.Data.Entities.PrjVormaske)
                    Return result
                End If

                Dim where As String = "where ("
                Dim param As New Dictionary(Of String, Object)
                Dim i As Integer = 0
                ' Each number gets its own numbered parameter, starting at 1. Example for {"A",
                ' "B"}: the loop builds where (PrjVor.[PrjNr] = @PrjNr1 or PrjVor.[PrjNr] =
                ' @PrjNr2 or , and the trim below cuts the final " or " and closes the bracket.
                ' Duplicate numbers add parameters but no extra conditions that match new rows.
                For Each PrjNr As String In plisPrjNrList
                    i += 1
                    where &= TableAlias & ".[PrjNr] = @PrjNr" & i.ToString & " or "
                    param.Add("PrjNr" & i.ToString, PrjNr)
                Next
                ' Removes the four characters of the trailing " or " and closes the group opened
                ' by "where (".
                where = where.Substring(0, where.Length - 4) & ")"
                ' All numbers go into a single statement, so the length of the list sets the
                ' number of parameters in that statement.
                result = GetList(where, param, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                result = New List(Of Common.VB.Data.Entities.PrjVormaske)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Fügt einen Datensatz in [Vormaske] ein.
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <remarks></remarks>
        Public Sub Insert(ByVal pEntity As PrjVormaske, ByRef prefstrErrMsg As String)
            ' Writes the main row, then creates or updates the companion row, then reads both
            ' record numbers back into pEntity. An error ends the sequence at the failing step and
            ' is reported in prefstrErrMsg. Steps already done stay done, because this method
            ' opens no transaction scope.
            prefstrErrMsg = ""
            Try
                Dim sql As String = SQLInsertString
                Dim dic As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is taken out of the parameters because SQLInsertString does not name
                ' it.
                dic.Remove("RecordNr")
                DA.DBNonQuery(DBName, sql, dic)

                ' The companion table is touched only if the filter lets through at least one
                ' companion field other than RecordNr2. That is always true with an empty filter,
                ' and a filter holding only main-table keys skips this step.
                If CreateParamsDictFromEntity2(pEntity).Keys.Any(Function(k) k <> "RecordNr2") Then
                    ' Looks for an existing companion row by the main project number PrjRepNr,
                    ' bound under the name PrjNr.
                    sql = "select count(*) from " & DA.GetTableName(DBName, TableName2) & " where PrjNr2 = @PrjNr"
                    dic.Clear()
                    dic.Add("PrjNr", pEntity.PrjRepNr)
                    Dim Count2 As Integer = DataAccess.CInt(DA.DBScalar(DBName, sql, dic))

                    If Count2 > 0 Then ' später sowieso UPDATE 
                        ' An existing companion row is updated in place, matched on PrjNr2. PrjNr
                        ' is added beside the entity's own parameters because the set list may
                        ' already use @PrjNr2.
                        sql = SQLUpdateString2
                        sql &= " where [PrjNr2] = @PrjNr"
                        dic = CreateParamsDictFromEntity2(pEntity)
                        dic.Add("PrjNr", pEntity.PrjRepNr)
                        dic.Remove("RecordNr2")
                        DA.DBNonQuery(DBName, sql, dic)
                    Else
                        ' There is no companion row yet, so one is inserted from the entity's
                        ' companion fields, without RecordNr2.
                        sql = SQLInsertString2
                        dic = CreateParamsDictFromEntity2(pEntity)
                        dic.Remove("RecordNr2")
                        DA.DBNonQuery(DBName, sql, dic)
                    End If
                End If

                ' RecordNr is read back by project number, so this relies on PrjRepNr picking out
                ' the row just inserted.
                sql = "select RecordNr from " & DA.GetTableName(DBName, TableName) & " where PrjNr = @PrjNr"
                ' At this point dic may be the main parameters or a companion dictionary; clearing
                ' it works for either.
                dic.Clear()
                dic.Add("PrjNr", pEntity.PrjRepNr)
                pEntity.RecordNr = DataAccess.CInt(DA.DBScalar(DBName, sql, dic))

                ' RecordNr2 is read back the same way, and this lookup runs even when the filter
                ' caused the companion step to be skipped.
                sql = "select RecordNr2 from " & DA.GetTableName(DBName, TableName2) & " where PrjNr2 = @PrjNr"
                dic.Clear()
                dic.Add("PrjNr", pEntity.PrjRepNr)
                pEntity.RecordNr2 = DataAccess.CInt(DA.DBScalar(DBName, sql, dic))

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Aktualisiert einen Datensatz in [Vormaske].
        ''' </summary>
        ''' <param name="pEntity"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <remarks></remarks>
        Public Sub Update(ByVal pEntity As PrjVormaske, ByRef prefstrErrMsg As String)
            ' Updates the main row identified by pEntity.RecordNr, then creates or updates the
            ' companion row. A RecordNr with no matching row makes the method do nothing and
            ' leaves prefstrErrMsg empty.
            prefstrErrMsg = ""
            Try
                Dim sql As String
                sql = "select count(*) from " & DA.GetTableName(DBName, TableName) & " where RecordNr = @RecordNr"
                Dim dic As Dictionary(Of String, Object)
                dic = New Dictionary(Of String, Object)
                dic.Add("RecordNr", pEntity.RecordNr)
                ' Existence check first; only a count above zero leads to any write.
                Dim Count As Integer = DataAccess.CInt(DA.DBScalar(DBName, sql, dic))
                If Count > 0 Then
                    sql = SQLUpdateString
                    sql &= " where [RecordNr] = @RecordNr"
                    ' The entity parameters without RecordNr are copied into the cleared dic, and
                    ' RecordNr is then added back for the where clause. This order avoids a
                    ' duplicate-key error from Add whether or not the filter included RecordNr.
                    Dim dicEntity As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                    dicEntity.Remove("RecordNr")
                    dic.Clear()
                    dicEntity.ToList.ForEach(Sub(kvp As KeyValuePair(Of String, Object)) dic.Add(kvp.Key, kvp.Value))
                    dic.Add("RecordNr", pEntity.RecordNr)
                    DA.DBNonQuery(DBName, sql, dic)

                    ' Companion handling matches Insert: it is skipped when the filter admits no
                    ' companion field besides RecordNr2; otherwise the row is updated by PrjNr2 if
                    ' one exists, or inserted if not.
                    If CreateParamsDictFromEntity2(pEntity).Keys.Any(Function(k) k <> "RecordNr2") Then
                        sql = "select count(*) from " & DA.GetTableName(DBName, TableName2) & " where PrjNr2 = @PrjNr"
                        dic.Clear()
                        dic.Add("PrjNr", pEntity.PrjRepNr)
                        Dim Count2 As Integer = DataAccess.CInt(DA.DBScalar(DBName, sql, dic))
                        If Count2 > 0 Then
                            sql = SQLUpdateString2
                            sql &= " where [PrjNr2] = @PrjNr"
                            ' A new dictionary replaces dic here. PrjNr is added beside the
                            ' companion parameters because the where clause binds the main project
                            ' number under that name.
                            dic = CreateParamsDictFromEntity2(pEntity)
                            dic.Add("PrjNr", pEntity.PrjRepNr)
                            dic.Remove("RecordNr2")
                            DA.DBNonQuery(DBName, sql, dic)
                        Else
                            ' The companion insert runs when the main row exists but has no
                            ' companion row yet, so Update also creates missing companion rows.
                            sql = SQLInsertString2
                            dic = CreateParamsDictFromEntity2(pEntity)
                            dic.Remove("RecordNr2")
                            DA.DBNonQuery(DBName, sql, dic)
                        End If
                    End If

                End If
            Catch ex As Exception
                ' Any exception becomes the message, and writes that finished before it are not
                ' reversed by this method.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

#End Region 'Methods

#End Region 'Properties and methods

    End Class

End Namespace
