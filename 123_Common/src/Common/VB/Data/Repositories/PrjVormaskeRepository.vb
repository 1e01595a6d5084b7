' Loads and saves project records whose fields are split across two tables of the "Projek"
' database: a main table keyed by RecordNr and PrjNr, and a second table joined to it through
' PrjNr = PrjNr2. Two shared column maps drive all generated SQL, and an instance-level
' PropertiesFilter can narrow every statement and parameter set to chosen fields; the generated
' SQL strings are cached per instance and discarded whenever the filter changes. Reads go through
' the private GetList, which appends a where clause to one left-join select and turns each row
' into an entity with CreateEntityFromDataReader. Insert and Update write the main row, then
' update or insert the matching second-table row by project number. Delete removes dependent
' synchronisation entries, project positions, the second-table row and the main row inside one
' transaction scope. Every public method reports failure by filling the ByRef message string
' instead of throwing; the one exception is a null list passed to GetListByPrjNrList.
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Namespace Common.VB.Data.Repositories
	 ''' <summary>
	 ''' Holds a DataAccess, a field filter and five cached SQL strings per instance, so two
	 ''' repositories with different filters never share generated statements, while the column maps
	 ''' are shared by all instances.
	 ''' </summary>
	 Public Class PrjVormaskeRepository

    ''' <summary>
    ''' Built on first use by DBColumnMapping; maps entity-side names, which double as SQL parameter
    ''' names and filter keys, to main-table column names.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Built on first use by DBColumnMapping2; same key-to-column scheme as the main map, but for
    ''' the second table that is joined through PrjNr2.
    ''' </summary>
    Private Shared _DBColumnMapping2 As Dictionary(Of String, String) = Nothing
    ''' <summary>
    ''' Set once in the constructor and used for every statement, table-name lookup and scalar query
    ''' this repository issues.
    ''' </summary>
    Private _DA As Classes.DataAccess
    ''' <summary>
    ''' An empty filter means every mapped field takes part; once it holds any names, only mapping
    ''' keys found in it are selected, inserted, updated or passed as parameters, and each change
    ''' clears the SQL caches below.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
    ''' <summary>
    ''' An empty string marks each of these caches as not yet built; the matching property fills it
    ''' on first access and the filter-change handler empties it again.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLInsertString2 As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""
    Private _SQLUpdateString2 As String = ""

    ''' <summary>
    ''' Gives the SQL builders and data methods one access path to the DataAccess handed to the
    ''' constructor.
    ''' </summary>
    Private ReadOnly Property DA() As Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Entries are added in the order the select and insert column lists are later generated, and
    ''' every key must equal the parameter name that CreateParamsDictFromEntity produces for the
    ''' same field, or the @-parameters in the generated SQL would find no value.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
        Get
            ' The map is created only when the shared field is still Nothing, so every later call,
            ' from any instance, returns the same dictionary.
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
                    ' The only entry whose key and column differ: the column name contains a
                    ' space, so the SQL builders wrap it in brackets, giving "[Technischer
                    ' Leiter]" as column and "@Technischer_Leiter" as parameter, and the select
                    ' aliases it as "PrjVorTechnischer_Leiter" for the reader.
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
    ''' Second-table counterpart of DBColumnMapping, built lazily in the same way; its keys end up
    ''' in SQLSelectString, SQLInsertString2, SQLUpdateString2 and CreateParamsDictFromEntity2.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping2() As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping2) Then
                _DBColumnMapping2 = New Dictionary(Of String, String)
                With _DBColumnMapping2
                    ' RecordNr2 is selected and read back, but both second-table insert and update
                    ' builders remove it, so it is never written.
                    .Add("RecordNr2", "RecordNr2")
                    ' PrjNr2 is the join column: the select matches it to the main table's PrjNr,
                    ' and Insert, Update and Delete all locate the second-table row by comparing
                    ' it with the main project number.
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
    ''' Passed as the database name to every DataAccess call and to GetTableName for both tables.
    ''' </summary>
    Public Shared ReadOnly Property DBName() As String
        Get
            Return "Projek"
        End Get
    End Property

	''' <summary>
	''' Callers add mapping keys before querying or saving; the names are matched against both
	''' column maps, so one filter narrows both tables at once, and names found in neither map have
	''' no effect.
	''' </summary>
	Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String)
		Get
			Return _PropertiesFilter
		End Get
	End Property

    Private ReadOnly Property SQLInsertString() As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim strATs As New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each mapItem As KeyValuePair(Of String, String) In DBColumnMapping
                    ' The same filter test is repeated in every builder and in the parameter
                    ' builders, which keeps the column list of each statement and the keys of its
                    ' parameter dictionary in step.
                    If PropertiesFilter.Count = 0 Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    ElseIf PropertiesFilter.Contains(mapItem.Key) Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    End If
                Next
                ' RecordNr is never part of the insert; Dictionary.Remove simply returns False
                ' when the filter had already excluded it.
                dicColumns.Remove("RecordNr")
                ' Values and Keys of one dictionary enumerate in matching order, so the n-th
                ' column in the list always pairs with the n-th @-parameter in the values clause.
                Dim strColumns As List(Of String) = dicColumns.Values.ToList
                Dim strParams As List(Of String) = dicColumns.Keys.ToList

                ' The physical table name comes from DA.GetTableName for the "Projek" database and
                ' "Vormaske"; the builder never hard-codes it.
                strATs.Append("insert into " & DA.GetTableName(DBName, TableName))
                strATs.Append(" ([" & String.Join("], [", strColumns) & "])")
                ' The keys, not the column names, become parameter names, so a column containing a
                ' space still gets a valid parameter such as @Technischer_Leiter.
                strATs.Append(" values (@" & String.Join(", @", strParams) & ")")
                _SQLInsertString = strATs.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Second-table insert built the same way as SQLInsertString, over DBColumnMapping2 and the
    ''' "Vormaske2" table name.
    ''' </summary>
    Private ReadOnly Property SQLInsertString2() As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString2) Then
                Dim strATs As New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each mapItem As KeyValuePair(Of String, String) In DBColumnMapping2
                    If PropertiesFilter.Count = 0 Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    ElseIf PropertiesFilter.Contains(mapItem.Key) Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    End If
                Next
                ' RecordNr2 is left out just like RecordNr in the main insert; callers remove it
                ' from the parameter dictionary as well.
                dicColumns.Remove("RecordNr2")
                Dim strColumns As List(Of String) = dicColumns.Values.ToList
                Dim strParams As List(Of String) = dicColumns.Keys.ToList

                strATs.Append("insert into " & DA.GetTableName(DBName, TableName2))
                strATs.Append(" ([" & String.Join("], [", strColumns) & "])")
                strATs.Append(" values (@" & String.Join(", @", strParams) & ")")
                _SQLInsertString2 = strATs.ToString
            End If
            Return _SQLInsertString2
        End Get
    End Property

    ''' <summary>
    ''' Builds one select over both tables in which each column is aliased as table alias plus
    ''' mapping key; CreateEntityFromDataReader looks columns up by exactly these aliases, so the
    ''' two must stay in step.
    ''' </summary>
    Private ReadOnly Property SQLSelectString() As String
		Get
			If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim strATs As New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
				For Each mapItem As KeyValuePair(Of String, String) In DBColumnMapping
					' With a filter of, say, {"RecordNr", "HEMail"}, dicColumns gets only RecordNr
					' and dicColumns2 only HEMail, so the select returns two columns.
					If PropertiesFilter.Count = 0 Then
						dicColumns.Add(mapItem.Key, mapItem.Value)
					ElseIf PropertiesFilter.Contains(mapItem.Key) Then
						dicColumns.Add(mapItem.Key, mapItem.Value)
					End If
				Next
                ' A separate dictionary keeps second-table keys apart so they can be prefixed with
                ' TableAlias2 rather than TableAlias.
                Dim dicColumns2 As New Dictionary(Of String, String)
                For Each mapItem As KeyValuePair(Of String, String) In DBColumnMapping2
                    If PropertiesFilter.Count = 0 Then
                        dicColumns2.Add(mapItem.Key, mapItem.Value)
                    ElseIf PropertiesFilter.Contains(mapItem.Key) Then
                        dicColumns2.Add(mapItem.Key, mapItem.Value)
                    End If
                Next
                ' Columns are written main table first, then second table, each followed by ", ".
                strATs.Append("select ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumns
                    ' For the pair ("Technischer_Leiter", "Technischer Leiter") this appends
                    ' "PrjVor.[Technischer Leiter] as [PrjVorTechnischer_Leiter], ".
                    strATs.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                Next
                For Each kvp As KeyValuePair(Of String, String) In dicColumns2
                    ' For ("RecordNr2", "RecordNr2") this appends "PrjVor2.[RecordNr2] as
                    ' [PrjVor2RecordNr2], "; the "PrjVor2" prefix keeps these aliases apart from
                    ' the main-table ones.
                    strATs.Append(TableAlias2 & ".[" & kvp.Value & "] as [" & TableAlias2 & kvp.Key & "], ")
                Next
                ' Drops the ", " left behind by the last column written in the two loops above.
                strATs.Remove(strATs.Length - 2, 2)
                ' The where text that GetList receives is appended after this from/join part, so
                ' it must refer to columns through the aliases PrjVor and PrjVor2.
                strATs.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                ' A left join keeps main rows that have no second-table row; for those rows the
                ' PrjVor2 columns arrive as database nulls.
                strATs.Append(" left join " & DA.GetTableName(DBName, TableName2) & " as " & TableAlias2)
                ' The join compares the physical PrjNr and PrjNr2 columns, so it works even when
                ' the filter leaves those fields out of the select list.
                strATs.Append(" on " & TableAlias & ".PrjNr = " & TableAlias2 & ".PrjNr2")
                _SQLSelectString = strATs.ToString
			End If
			Return _SQLSelectString
		End Get
	End Property

    Private ReadOnly Property SQLUpdateString() As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim strATs As New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each mapItem As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    ElseIf PropertiesFilter.Contains(mapItem.Key) Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    End If
                Next
                ' RecordNr identifies the row and is not reassigned; it reaches the statement only
                ' through the where clause Update appends.
                dicColumns.Remove("RecordNr")
                strATs.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumns
                    ' With no filter the first entry gives "[PrjNr]=@PrjNr, "; a column with a
                    ' space gives "[Technischer Leiter]=@Technischer_Leiter, ".
                    strATs.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                ' Removes the ", " after the last assignment so that the caller's where clause can
                ' follow directly.
                strATs.Remove(strATs.Length - 2, 2)
                _SQLUpdateString = strATs.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString2() As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString2) Then
                Dim strATs As New StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)
                For Each mapItem As KeyValuePair(Of String, String) In DBColumnMapping2
                    If PropertiesFilter.Count = 0 Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    ElseIf PropertiesFilter.Contains(mapItem.Key) Then
                        dicColumns.Add(mapItem.Key, mapItem.Value)
                    End If
                Next
                ' RecordNr2 is never assigned, so the update only touches the data columns of the
                ' second-table row.
                dicColumns.Remove("RecordNr2")
                strATs.Append("update " & DA.GetTableName(DBName, TableName2) & " set ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumns
                    strATs.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                strATs.Remove(strATs.Length - 2, 2)
                _SQLUpdateString2 = strATs.ToString
            End If
            Return _SQLUpdateString2
        End Get
    End Property

	''' <summary>
	''' Prefix for main-table aliases both in the select's column aliases, such as "PrjVorHNr", and
	''' in the where clauses built by GetByPrjNr, GetByRecordNr, GetListByHNr and
	''' GetListByPrjNrList.
	''' </summary>
	Friend Shared ReadOnly Property TableAlias() As String
		Get
			Return "PrjVor"
		End Get
	End Property

    ''' <summary>
    ''' Prefix for second-table aliases; CreateEntityFromDataReader reads the second-table fields
    ''' under names such as "PrjVor2HEMail".
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias2() As String
        Get
            Return "PrjVor2"
        End Get
    End Property

    ''' <summary>
    ''' Logical main-table name handed to DA.GetTableName in every statement against the main table.
    ''' </summary>
    Public Shared ReadOnly Property TableName() As String
		Get
			Return "Vormaske"
		End Get
    End Property

    ''' <summary>
    ''' Logical second-table name; its rows are matched to main rows through PrjNr2.
    ''' </summary>
    Public Shared ReadOnly Property TableName2() As String
        Get
            Return "Vormaske2"
        End Get
    End Property

    ''' <summary>
    ''' Any add, remove or clear on the filter empties all five cached statements, so the next
    ''' access rebuilds them from the new set of fields; without this, a statement built for an
    ''' earlier filter would be reused.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLInsertString2 = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
        _SQLUpdateString2 = String.Empty
    End Sub

    ''' <summary>
    ''' Requires the DataAccess used for all later statements; nothing is queried here.
    ''' </summary>
    Public Sub New(ByVal pDA As Classes.DataAccess)
        _DA = pDA
        ' Removing before adding ensures the handler is attached exactly once, so a filter change
        ' triggers the cache reset a single time.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Passed as the row factory to DA.DBSelect in GetList and called once per row; it sets only
    ''' those properties whose aliased column is present in the result, so with a PropertiesFilter
    ''' the omitted properties keep the values a new entity starts with.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.PrjVormaske
        ' Column names are collected per call and looked up with List.IndexOf, which compares
        ' exactly, so an alias that differs in case or spelling from the select is skipped without
        ' any error.
        Dim lstColumns As List(Of String) = (From i As Int32 In Enumerable.Range(0, pDataReader.FieldCount)
                                             Select pDataReader.GetName(i)).ToList
        Dim intOrdinal As Int32
        Dim objEntity As New Entities.PrjVormaske
        With objEntity
            ' Each block follows one pattern: find the alias built as TableAlias plus the mapping
            ' key, then convert with the DataAccess helper matching the property's type.
            intOrdinal = lstColumns.IndexOf(TableAlias & "RecordNr")
            If intOrdinal >= 0 Then
                .RecordNr = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjNr")
            If intOrdinal >= 0 Then
                ' The column aliased "PrjVorPrjNr" fills the entity property PrjRepNr;
                ' CreateParamsDictFromEntity maps it back to the PrjNr parameter, and Insert and
                ' Update use the same property to find the second-table row.
                .PrjRepNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjSuchbegriff")
            If intOrdinal >= 0 Then
                ' Here and for the next six blocks the Prj prefix is dropped on the entity side:
                ' PrjSuchbegriff goes to Suchbegriff, PrjEDatum to EDatum, and so on.
                .Suchbegriff = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjBezeichnung")
            If intOrdinal >= 0 Then
                .Bezeichnung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjEDatum")
            If intOrdinal >= 0 Then
                ' Date columns pass through DataAccess.CDate, integer columns through CInt, text
                ' through CStr, decimals through CDbl and flags through CBool; the property's type
                ' decides which helper is used in each block.
                .EDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjEName")
            If intOrdinal >= 0 Then
                .EName = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjBDatum")
            If intOrdinal >= 0 Then
                .BDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PrjBName")
            If intOrdinal >= 0 Then
                .BName = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Status")
            If intOrdinal >= 0 Then
                .Status = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Erledigt")
            If intOrdinal >= 0 Then
                .Erledigt = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Lohngruppe")
            If intOrdinal >= 0 Then
                .Lohngruppe = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Materialgruppe")
            If intOrdinal >= 0 Then
                .Materialgruppe = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Fremdgruppe")
            If intOrdinal >= 0 Then
                .Fremdgruppe = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HNr")
            If intOrdinal >= 0 Then
                .HNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HAnrede")
            If intOrdinal >= 0 Then
                .HAnrede = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HName1")
            If intOrdinal >= 0 Then
                .HName1 = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HName2")
            If intOrdinal >= 0 Then
                .HName2 = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HName3")
            If intOrdinal >= 0 Then
                .HName3 = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HName4")
            If intOrdinal >= 0 Then
                .HName4 = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HStraße")
            If intOrdinal >= 0 Then
                .HStraße = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HNKZ")
            If intOrdinal >= 0 Then
                .HNKZ = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HPLZ")
            If intOrdinal >= 0 Then
                .HPLZ = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HOrt")
            If intOrdinal >= 0 Then
                .HOrt = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HTelefon")
            If intOrdinal >= 0 Then
                .HTelefon = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HFax")
            If intOrdinal >= 0 Then
                .HFax = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HMobil")
            If intOrdinal >= 0 Then
                .HMobil = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "BNr")
            If intOrdinal >= 0 Then
                .BNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "BAdresse")
            If intOrdinal >= 0 Then
                .BAdresse = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AngebotAdresse")
            If intOrdinal >= 0 Then
                .AngebotAdresse = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "RechnungsAdresse")
            If intOrdinal >= 0 Then
                .RechnungsAdresse = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ArchAdresse")
            If intOrdinal >= 0 Then
                .ArchAdresse = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AufbestAdresse")
            If intOrdinal >= 0 Then
                .AufbestAdresse = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Bestellzeichen")
            If intOrdinal >= 0 Then
                .Bestellzeichen = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnschreibenAngebot")
            If intOrdinal >= 0 Then
                .AnschreibenAngebot = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "SchlußtextAngebot")
            If intOrdinal >= 0 Then
                .SchlußtextAngebot = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnschreibenAuftragsbest")
            If intOrdinal >= 0 Then
                .AnschreibenAuftragsbest = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "SchlußtextAuftragsbest")
            If intOrdinal >= 0 Then
                .SchlußtextAuftragsbest = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnschreibenRechnung")
            If intOrdinal >= 0 Then
                .AnschreibenRechnung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "SchlußtextRechnung")
            If intOrdinal >= 0 Then
                .SchlußtextRechnung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MWSt")
            If intOrdinal >= 0 Then
                .MWSt = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Werbezeilen1")
            If intOrdinal >= 0 Then
                .Werbezeilen1 = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Werbezeilen2")
            If intOrdinal >= 0 Then
                .Werbezeilen2 = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Endwert")
            If intOrdinal >= 0 Then
                .Endwert = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "RechnungsNr")
            If intOrdinal >= 0 Then
                .RechnungsNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "RechnungsDatum")
            If intOrdinal >= 0 Then
                .RechnungsDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GutschriftNr")
            If intOrdinal >= 0 Then
                .GutschriftNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ZBedSkontoZeit")
            If intOrdinal >= 0 Then
                .ZBedSkontoZeit = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ZBedSkonto")
            If intOrdinal >= 0 Then
                .ZBedSkonto = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ZBedFrist")
            If intOrdinal >= 0 Then
                .ZBedFrist = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ZBedText")
            If intOrdinal >= 0 Then
                .ZBedText = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "LBed")
            If intOrdinal >= 0 Then
                .LBed = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AuszuführendeArbeiten")
            If intOrdinal >= 0 Then
                .AuszuführendeArbeiten = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Lieferung")
            If intOrdinal >= 0 Then
                .Lieferung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Material")
            If intOrdinal >= 0 Then
                .Material = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Zeit")
            If intOrdinal >= 0 Then
                .Zeit = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Bemerkung")
            If intOrdinal >= 0 Then
                .Bemerkung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Fahrtpauschale")
            If intOrdinal >= 0 Then
                .Fahrtpauschale = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PosStart")
            If intOrdinal >= 0 Then
                .PosStart = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "PosErhöhen")
            If intOrdinal >= 0 Then
                .PosErhöhen = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "TitelStart")
            If intOrdinal >= 0 Then
                .TitelStart = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "TitelErhöhen")
            If intOrdinal >= 0 Then
                .TitelErhöhen = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GewerkStart")
            If intOrdinal >= 0 Then
                .GewerkStart = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GewerkErhöhen")
            If intOrdinal >= 0 Then
                .GewerkErhöhen = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "LosStart")
            If intOrdinal >= 0 Then
                .LosStart = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "LosErhöhen")
            If intOrdinal >= 0 Then
                .LosErhöhen = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AutoNr")
            If intOrdinal >= 0 Then
                .AutoNr = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GAEBIMPOFile")
            If intOrdinal >= 0 Then
                .GAEBIMPOFile = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Wiedervorlage")
            If intOrdinal >= 0 Then
                .Wiedervorlage = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Technischer_Leiter")
            If intOrdinal >= 0 Then
                ' The alias is the mapping key with the underscore, "PrjVorTechnischer_Leiter",
                ' even though the physical column is "Technischer Leiter".
                .Technischer_Leiter = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Projektart")
            If intOrdinal >= 0 Then
                .Projektart = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Auftragseingang")
            If intOrdinal >= 0 Then
                .Auftragseingang = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AusführungGeplantVon")
            If intOrdinal >= 0 Then
                .AusführungGeplantVon = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AusführungGeplantBis")
            If intOrdinal >= 0 Then
                .AusführungGeplantBis = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AbnahmeAm")
            If intOrdinal >= 0 Then
                .AbnahmeAm = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AusführungIstVon")
            If intOrdinal >= 0 Then
                .AusführungIstVon = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AusführungIstBis")
            If intOrdinal >= 0 Then
                .AusführungIstBis = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Volumen")
            If intOrdinal >= 0 Then
                .Volumen = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Angebotsabgabe")
            If intOrdinal >= 0 Then
                .Angebotsabgabe = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Zuschlagsfrist")
            If intOrdinal >= 0 Then
                .Zuschlagsfrist = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Wetterabhängig")
            If intOrdinal >= 0 Then
                .Wetterabhängig = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "DruckNotizAngebot")
            If intOrdinal >= 0 Then
                .DruckNotizAngebot = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "DruckNotizAuftragsbest")
            If intOrdinal >= 0 Then
                .DruckNotizAuftragsbest = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "DruckNotizRechnung")
            If intOrdinal >= 0 Then
                .DruckNotizRechnung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AuslBetrag")
            If intOrdinal >= 0 Then
                .AuslBetrag = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AuslBerechnung")
            If intOrdinal >= 0 Then
                .AuslBerechnung = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "LohnMatgruppenausLV")
            If intOrdinal >= 0 Then
                .LohnMatgruppenausLV = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Sachbearbeiter")
            If intOrdinal >= 0 Then
                .Sachbearbeiter = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Rundung")
            If intOrdinal >= 0 Then
                .Rundung = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Streckenpreis")
            If intOrdinal >= 0 Then
                .Streckenpreis = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "DBVersion")
            If intOrdinal >= 0 Then
                .DBVersion = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "KorrekturNotwendig")
            If intOrdinal >= 0 Then
                .KorrekturNotwendig = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Gebäudebezeichnung")
            If intOrdinal >= 0 Then
                .Gebäudebezeichnung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Verfügungsbetrag")
            If intOrdinal >= 0 Then
                .Verfügungsbetrag = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "SAPAngebotsNr")
            If intOrdinal >= 0 Then
                .SAPAngebotsNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnsprechpartnerNr")
            If intOrdinal >= 0 Then
                .AnsprechpartnerNr = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Kontierungsobjekt")
            If intOrdinal >= 0 Then
                .Kontierungsobjekt = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "LetztenPreisVerwenden")
            If intOrdinal >= 0 Then
                .LetztenPreisVerwenden = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Musterprojekt")
            If intOrdinal >= 0 Then
                .Musterprojekt = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Gebäudetyp")
            If intOrdinal >= 0 Then
                .Gebäudetyp = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ProjektGesperrt")
            If intOrdinal >= 0 Then
                .ProjektGesperrt = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ZeitZuschlag")
            If intOrdinal >= 0 Then
                .ZeitZuschlag = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Projektgruppe")
            If intOrdinal >= 0 Then
                .Projektgruppe = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GewaehrleistungProz")
            If intOrdinal >= 0 Then
                .GewaehrleistungProz = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GewaehrleistungBez")
            If intOrdinal >= 0 Then
                .GewaehrleistungBez = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "GewaehrleistungDatum")
            If intOrdinal >= 0 Then
                .GewaehrleistungDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonJobERP")
            If intOrdinal >= 0 Then
                .MareonJobERP = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonEP")
            If intOrdinal >= 0 Then
                .MareonEP = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnschreibenDeckblattAngebot")
            If intOrdinal >= 0 Then
                .AnschreibenDeckblattAngebot = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnschreibenDeckblattRechnung")
            If intOrdinal >= 0 Then
                .AnschreibenDeckblattRechnung = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Privatkunde")
            If intOrdinal >= 0 Then
                .Privatkunde = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AktVariante")
            If intOrdinal >= 0 Then
                .AktVariante = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "HStadtteil")
            If intOrdinal >= 0 Then
                .HStadtteil = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "Kostenstelle")
            If intOrdinal >= 0 Then
                .Kostenstelle = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "ObjektwertPlan")
            If intOrdinal >= 0 Then
                .ObjektwertPlan = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "KurztextWV")
            If intOrdinal >= 0 Then
                .KurztextWV = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "LieferDatum")
            If intOrdinal >= 0 Then
                .LieferDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AnschreibenDeckblattAuftragsbest")
            If intOrdinal >= 0 Then
                .AnschreibenDeckblattAuftragsbest = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "AngebotGueltigDatum")
            If intOrdinal >= 0 Then
                .AngebotGueltigDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonUNR")
            If intOrdinal >= 0 Then
                .MareonUNR = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonSubUNR")
            If intOrdinal >= 0 Then
                .MareonSubUNR = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonPN")
            If intOrdinal >= 0 Then
                .MareonPN = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonSchaetzkosten")
            If intOrdinal >= 0 Then
                .MareonSchaetzkosten = Classes.DataAccess.CDbl(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonChangeDate")
            If intOrdinal >= 0 Then
                .MareonChangeDate = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonInvoiceNr")
            If intOrdinal >= 0 Then
                .MareonInvoiceNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias & "MareonAuftragsart")
            If intOrdinal >= 0 Then
                .MareonAuftragsart = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If

            ' From here on the second-table fields are read under the PrjVor2 prefix; for main
            ' rows without a joined row these columns hold database nulls, and what the property
            ' receives is whatever the DataAccess helper returns for such a value.
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "RecordNr2")
            If intOrdinal >= 0 Then
                .RecordNr2 = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "PrjNr2")
            If intOrdinal >= 0 Then
                ' PrjNr2 is read as its own property, separate from PrjRepNr, although the join
                ' makes the two equal whenever a second-table row exists.
                .PrjNr2 = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "Synchronisierung")
            If intOrdinal >= 0 Then
                .Synchronisierung = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "IstSynchronisiert")
            If intOrdinal >= 0 Then
                .IstSynchronisiert = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "HEMail")
            If intOrdinal >= 0 Then
                .HEMail = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "HMobil2")
            If intOrdinal >= 0 Then
                .HMobil2 = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "WartungPrjNr")
            If intOrdinal >= 0 Then
                .WartungPrjNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "WartungsProjekt")
            If intOrdinal >= 0 Then
                .WartungsProjekt = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "WartungsIntervall")
            If intOrdinal >= 0 Then
                .WartungsIntervall = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "WartungsErinnerungTageVor")
            If intOrdinal >= 0 Then
                .WartungsErinnerungTageVor = Classes.DataAccess.CInt(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "WartungFolgeDatum")
            If intOrdinal >= 0 Then
                .WartungFolgeDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "WartungAuftrNr")
            If intOrdinal >= 0 Then
                .WartungAuftrNr = Classes.DataAccess.CStr(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "ArbAufDruckDatum")
            If intOrdinal >= 0 Then
                .ArbAufDruckDatum = Classes.DataAccess.CDate(pDataReader(intOrdinal))
            End If
            intOrdinal = lstColumns.IndexOf(TableAlias2 & "VarPrjSpez")
            If intOrdinal >= 0 Then
                .VarPrjSpez = Classes.DataAccess.CBool(pDataReader(intOrdinal))
            End If

        End With
        ' Properties for columns the select did not return keep the values a freshly constructed
        ' entity has.
        Return objEntity
    End Function

    ''' <summary>
    ''' Returns parameter values keyed exactly like DBColumnMapping, so each key matches an
    ''' @-parameter in SQLInsertString or SQLUpdateString; the filter test mirrors the SQL builders,
    ''' keeping parameters and placeholders identical as sets.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(ByVal pEntity As Entities.PrjVormaske) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)
        With dicParams
            ' RecordNr is included whenever the filter allows it; Insert and Update both remove it
            ' again before executing.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
                .Add("RecordNr", pEntity.RecordNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then
                ' The entity's PrjRepNr supplies the value for the PrjNr column.
                .Add("PrjNr", pEntity.PrjRepNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjSuchbegriff") Then
                .Add("PrjSuchbegriff", pEntity.Suchbegriff)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjBezeichnung") Then
                .Add("PrjBezeichnung", pEntity.Bezeichnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjEDatum") Then
                .Add("PrjEDatum", pEntity.EDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjEName") Then
                .Add("PrjEName", pEntity.EName)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjBDatum") Then
                .Add("PrjBDatum", pEntity.BDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjBName") Then
                .Add("PrjBName", pEntity.BName)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Status") Then
                .Add("Status", pEntity.Status)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erledigt") Then
                .Add("Erledigt", pEntity.Erledigt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then
                .Add("Lohngruppe", pEntity.Lohngruppe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialgruppe") Then
                .Add("Materialgruppe", pEntity.Materialgruppe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fremdgruppe") Then
                .Add("Fremdgruppe", pEntity.Fremdgruppe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HNr") Then
                .Add("HNr", pEntity.HNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HAnrede") Then
                .Add("HAnrede", pEntity.HAnrede)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName1") Then
                .Add("HName1", pEntity.HName1)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName2") Then
                .Add("HName2", pEntity.HName2)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName3") Then
                .Add("HName3", pEntity.HName3)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName4") Then
                .Add("HName4", pEntity.HName4)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HStraße") Then
                .Add("HStraße", pEntity.HStraße)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HNKZ") Then
                .Add("HNKZ", pEntity.HNKZ)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HPLZ") Then
                .Add("HPLZ", pEntity.HPLZ)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HOrt") Then
                .Add("HOrt", pEntity.HOrt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HTelefon") Then
                .Add("HTelefon", pEntity.HTelefon)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HFax") Then
                .Add("HFax", pEntity.HFax)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HMobil") Then
                .Add("HMobil", pEntity.HMobil)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BNr") Then
                .Add("BNr", pEntity.BNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BAdresse") Then
                .Add("BAdresse", pEntity.BAdresse)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngebotAdresse") Then
                .Add("AngebotAdresse", pEntity.AngebotAdresse)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsAdresse") Then
                .Add("RechnungsAdresse", pEntity.RechnungsAdresse)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchAdresse") Then
                .Add("ArchAdresse", pEntity.ArchAdresse)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufbestAdresse") Then
                .Add("AufbestAdresse", pEntity.AufbestAdresse)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bestellzeichen") Then
                .Add("Bestellzeichen", pEntity.Bestellzeichen)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenAngebot") Then
                .Add("AnschreibenAngebot", pEntity.AnschreibenAngebot)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchlußtextAngebot") Then
                .Add("SchlußtextAngebot", pEntity.SchlußtextAngebot)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenAuftragsbest") Then
                .Add("AnschreibenAuftragsbest", pEntity.AnschreibenAuftragsbest)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchlußtextAuftragsbest") Then
                .Add("SchlußtextAuftragsbest", pEntity.SchlußtextAuftragsbest)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenRechnung") Then
                .Add("AnschreibenRechnung", pEntity.AnschreibenRechnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchlußtextRechnung") Then
                .Add("SchlußtextRechnung", pEntity.SchlußtextRechnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWSt") Then
                .Add("MWSt", pEntity.MWSt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen1") Then
                .Add("Werbezeilen1", pEntity.Werbezeilen1)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen2") Then
                .Add("Werbezeilen2", pEntity.Werbezeilen2)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Endwert") Then
                .Add("Endwert", pEntity.Endwert)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsNr") Then
                .Add("RechnungsNr", pEntity.RechnungsNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsDatum") Then
                .Add("RechnungsDatum", pEntity.RechnungsDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GutschriftNr") Then
                .Add("GutschriftNr", pEntity.GutschriftNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedSkontoZeit") Then
                .Add("ZBedSkontoZeit", pEntity.ZBedSkontoZeit)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedSkonto") Then
                .Add("ZBedSkonto", pEntity.ZBedSkonto)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedFrist") Then
                .Add("ZBedFrist", pEntity.ZBedFrist)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedText") Then
                .Add("ZBedText", pEntity.ZBedText)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LBed") Then
                .Add("LBed", pEntity.LBed)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuszuführendeArbeiten") Then
                .Add("AuszuführendeArbeiten", pEntity.AuszuführendeArbeiten)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lieferung") Then
                .Add("Lieferung", pEntity.Lieferung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Material") Then
                .Add("Material", pEntity.Material)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Zeit") Then
                .Add("Zeit", pEntity.Zeit)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then
                .Add("Bemerkung", pEntity.Bemerkung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fahrtpauschale") Then
                .Add("Fahrtpauschale", pEntity.Fahrtpauschale)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosStart") Then
                .Add("PosStart", pEntity.PosStart)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosErhöhen") Then
                .Add("PosErhöhen", pEntity.PosErhöhen)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TitelStart") Then
                .Add("TitelStart", pEntity.TitelStart)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TitelErhöhen") Then
                .Add("TitelErhöhen", pEntity.TitelErhöhen)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewerkStart") Then
                .Add("GewerkStart", pEntity.GewerkStart)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewerkErhöhen") Then
                .Add("GewerkErhöhen", pEntity.GewerkErhöhen)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LosStart") Then
                .Add("LosStart", pEntity.LosStart)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LosErhöhen") Then
                .Add("LosErhöhen", pEntity.LosErhöhen)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AutoNr") Then
                .Add("AutoNr", pEntity.AutoNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GAEBIMPOFile") Then
                .Add("GAEBIMPOFile", pEntity.GAEBIMPOFile)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Wiedervorlage") Then
                .Add("Wiedervorlage", pEntity.Wiedervorlage)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Technischer_Leiter") Then
                ' The key keeps the underscore so it matches the "@Technischer_Leiter" placeholder
                ' the SQL builders derive from the same mapping key.
                .Add("Technischer_Leiter", pEntity.Technischer_Leiter)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projektart") Then
                .Add("Projektart", pEntity.Projektart)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Auftragseingang") Then
                .Add("Auftragseingang", pEntity.Auftragseingang)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungGeplantVon") Then
                .Add("AusführungGeplantVon", pEntity.AusführungGeplantVon)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungGeplantBis") Then
                .Add("AusführungGeplantBis", pEntity.AusführungGeplantBis)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AbnahmeAm") Then
                .Add("AbnahmeAm", pEntity.AbnahmeAm)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungIstVon") Then
                .Add("AusführungIstVon", pEntity.AusführungIstVon)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungIstBis") Then
                .Add("AusführungIstBis", pEntity.AusführungIstBis)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Volumen") Then
                .Add("Volumen", pEntity.Volumen)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Angebotsabgabe") Then
                .Add("Angebotsabgabe", pEntity.Angebotsabgabe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Zuschlagsfrist") Then
                .Add("Zuschlagsfrist", pEntity.Zuschlagsfrist)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Wetterabhängig") Then
                .Add("Wetterabhängig", pEntity.Wetterabhängig)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckNotizAngebot") Then
                .Add("DruckNotizAngebot", pEntity.DruckNotizAngebot)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckNotizAuftragsbest") Then
                .Add("DruckNotizAuftragsbest", pEntity.DruckNotizAuftragsbest)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckNotizRechnung") Then
                .Add("DruckNotizRechnung", pEntity.DruckNotizRechnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslBetrag") Then
                .Add("AuslBetrag", pEntity.AuslBetrag)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslBerechnung") Then
                .Add("AuslBerechnung", pEntity.AuslBerechnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnMatgruppenausLV") Then
                .Add("LohnMatgruppenausLV", pEntity.LohnMatgruppenausLV)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Sachbearbeiter") Then
                .Add("Sachbearbeiter", pEntity.Sachbearbeiter)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rundung") Then
                .Add("Rundung", pEntity.Rundung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Streckenpreis") Then
                .Add("Streckenpreis", pEntity.Streckenpreis)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DBVersion") Then
                .Add("DBVersion", pEntity.DBVersion)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KorrekturNotwendig") Then
                .Add("KorrekturNotwendig", pEntity.KorrekturNotwendig)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gebäudebezeichnung") Then
                .Add("Gebäudebezeichnung", pEntity.Gebäudebezeichnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verfügungsbetrag") Then
                .Add("Verfügungsbetrag", pEntity.Verfügungsbetrag)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SAPAngebotsNr") Then
                .Add("SAPAngebotsNr", pEntity.SAPAngebotsNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsprechpartnerNr") Then
                .Add("AnsprechpartnerNr", pEntity.AnsprechpartnerNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kontierungsobjekt") Then
                .Add("Kontierungsobjekt", pEntity.Kontierungsobjekt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LetztenPreisVerwenden") Then
                .Add("LetztenPreisVerwenden", pEntity.LetztenPreisVerwenden)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Musterprojekt") Then
                .Add("Musterprojekt", pEntity.Musterprojekt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gebäudetyp") Then
                .Add("Gebäudetyp", pEntity.Gebäudetyp)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektGesperrt") Then
                .Add("ProjektGesperrt", pEntity.ProjektGesperrt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZeitZuschlag") Then
                .Add("ZeitZuschlag", pEntity.ZeitZuschlag)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projektgruppe") Then
                .Add("Projektgruppe", pEntity.Projektgruppe)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewaehrleistungProz") Then
                .Add("GewaehrleistungProz", pEntity.GewaehrleistungProz)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewaehrleistungBez") Then
                .Add("GewaehrleistungBez", pEntity.GewaehrleistungBez)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewaehrleistungDatum") Then
                .Add("GewaehrleistungDatum", pEntity.GewaehrleistungDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonJobERP") Then
                .Add("MareonJobERP", pEntity.MareonJobERP)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonEP") Then
                .Add("MareonEP", pEntity.MareonEP)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenDeckblattAngebot") Then
                .Add("AnschreibenDeckblattAngebot", pEntity.AnschreibenDeckblattAngebot)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenDeckblattRechnung") Then
                .Add("AnschreibenDeckblattRechnung", pEntity.AnschreibenDeckblattRechnung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Privatkunde") Then
                .Add("Privatkunde", pEntity.Privatkunde)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AktVariante") Then
                .Add("AktVariante", pEntity.AktVariante)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HStadtteil") Then
                .Add("HStadtteil", pEntity.HStadtteil)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kostenstelle") Then
                .Add("Kostenstelle", pEntity.Kostenstelle)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ObjektwertPlan") Then
                .Add("ObjektwertPlan", pEntity.ObjektwertPlan)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KurztextWV") Then
                .Add("KurztextWV", pEntity.KurztextWV)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferDatum") Then
                .Add("LieferDatum", pEntity.LieferDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenDeckblattAuftragsbest") Then
                .Add("AnschreibenDeckblattAuftragsbest", pEntity.AnschreibenDeckblattAuftragsbest)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngebotGueltigDatum") Then
                .Add("AngebotGueltigDatum", pEntity.AngebotGueltigDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonUNR") Then
                .Add("MareonUNR", pEntity.MareonUNR)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonSubUNR") Then
                .Add("MareonSubUNR", pEntity.MareonSubUNR)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonPN") Then
                .Add("MareonPN", pEntity.MareonPN)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonSchaetzkosten") Then
                .Add("MareonSchaetzkosten", pEntity.MareonSchaetzkosten)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonChangeDate") Then
                .Add("MareonChangeDate", pEntity.MareonChangeDate)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonInvoiceNr") Then
                .Add("MareonInvoiceNr", pEntity.MareonInvoiceNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonAuftragsart") Then
                .Add("MareonAuftragsart", pEntity.MareonAuftragsart)
            End If
        End With
        ' Callers reuse or modify this dictionary; it is freshly created on every call, so
        ' changing it does not affect later calls.
        Return dicParams
    End Function

    ''' <summary>
    ''' Second-table counterpart of CreateParamsDictFromEntity; its keys match the @-parameters of
    ''' SQLInsertString2 and SQLUpdateString2.
    ''' </summary>
    Private Function CreateParamsDictFromEntity2(ByVal pEntity As Entities.PrjVormaske) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)
        With dicParams
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr2") Then
                ' RecordNr2 is added when the filter allows it, but every caller removes it,
                ' because neither second-table statement has a RecordNr2 placeholder.
                .Add("RecordNr2", pEntity.RecordNr2)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr2") Then
                .Add("PrjNr2", pEntity.PrjNr2)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Synchronisierung") Then
                .Add("Synchronisierung", pEntity.Synchronisierung)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstSynchronisiert") Then
                .Add("IstSynchronisiert", pEntity.IstSynchronisiert)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HEMail") Then
                .Add("HEMail", pEntity.HEMail)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HMobil2") Then
                .Add("HMobil2", pEntity.HMobil2)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungPrjNr") Then
                .Add("WartungPrjNr", pEntity.WartungPrjNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungsProjekt") Then
                .Add("WartungsProjekt", pEntity.WartungsProjekt)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungsIntervall") Then
                .Add("WartungsIntervall", pEntity.WartungsIntervall)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungsErinnerungTageVor") Then
                .Add("WartungsErinnerungTageVor", pEntity.WartungsErinnerungTageVor)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungFolgeDatum") Then
                .Add("WartungFolgeDatum", pEntity.WartungFolgeDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungAuftrNr") Then
                .Add("WartungAuftrNr", pEntity.WartungAuftrNr)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbAufDruckDatum") Then
                .Add("ArbAufDruckDatum", pEntity.ArbAufDruckDatum)
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VarPrjSpez") Then
                .Add("VarPrjSpez", pEntity.VarPrjSpez)
            End If

        End With
        Return dicParams
    End Function

    ''' <summary>
    ''' Deletes the main row with the given RecordNr together with the data that depends on its
    ''' project number; every step after the lookup runs inside one transaction scope, and the first
    ''' failure stops the sequence with the message left in prefstrErrMsg.
    ''' </summary>
    Public Sub Delete(ByVal pintRecordNr As Int32,
                              ByRef prefstrErrMsg As String)
        ' Cleared first so that the callees below, which write to the same variable, can be
        ' checked after each call.
        prefstrErrMsg = ""
        Try
            'Projektnummer bestimmen
            Dim strSQL As String = "select PrjNr from " & DA.GetTableName(DBName, TableName) & " where RecordNr = @RecordNr"
            Dim pdicParams As New Dictionary(Of String, Object)
            pdicParams.Add("RecordNr", pintRecordNr)
            ' The project number is read before the scope opens, because every dependent delete
            ' below is keyed by it rather than by RecordNr.
            Dim strPrjNr As String = Classes.DataAccess.CStr(DA.DBScalar(DBName, strSQL, pdicParams))
            ' Complete is called only at the very end, so any early Exit Sub or exception leaves
            ' the scope without being completed.
            Using scp As ITransactionScope = TransactionScopeFactory.CreateScope
                Dim XCodexsync As New TeltaLiaCloudGlobalSynchroRepository(DA)
                ' The reference is built from the enum member name and the project number, e.g.
                ' "Projekt 1001" for project number "1001", and is combined with the value from
                ' DA.GetFirmenNrFromView for this database.
                XCodexsync.DeleteByBezugAufFirmenNr(Entities.EnumBezug.Projekt.ToString & " " & strPrjNr, DA.GetFirmenNrFromView(DBName), prefstrErrMsg)
                ' Leaving the Using block here disposes the scope without Complete, so none of the
                ' deletes below are issued.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                'vorher alle zugehörigen ProjektPosition-DS löschen:
                Dim PrjPosRep As New ProjektPositionRepository(DA)
                ' With these two filter entries the position repository selects only RecordNr and
                ' PrjNr, which is all the delete loop needs.
                PrjPosRep.PropertiesFilter.Add("RecordNr")
                PrjPosRep.PropertiesFilter.Add("PrjNr")
                Dim lstPrjPos As Generic.List(Of ProjektPosition) = PrjPosRep.GetListByPrjNr(strPrjNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                ' Positions are deleted one by one through their own repository, so the first
                ' failing delete stops the loop and the whole method.
                For Each PrjPosEntity As ProjektPosition In lstPrjPos
                    PrjPosRep.Delete(PrjPosEntity.RecordNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                Next
                ' The second-table delete is skipped when the looked-up project number is empty,
                ' so an empty value never deletes second-table rows matched on an empty PrjNr2.
                If Not String.IsNullOrEmpty(strPrjNr) Then
                    strSQL = "delete from " & DA.GetTableName(DBName, TableName2) &
                             " where [PrjNr2] = @PrjNr2"
                    ' The parameter dictionary is reused across statements, so it is cleared
                    ' before each new set of parameters to avoid stale keys and duplicate-key
                    ' errors.
                    pdicParams.Clear()
                    pdicParams.Add("PrjNr2", strPrjNr)
                    DA.DBNonQuery(DBName, strSQL, pdicParams)
                End If
                ' The main row is deleted last, after everything keyed by its project number has
                ' been removed.
                strSQL = "delete from " & DA.GetTableName(DBName, TableName) &
                         " where [RecordNr] = @RecordNr"
                pdicParams.Clear()
                pdicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, pdicParams)
                ' Marks the scope as successful; this line is reached only when every earlier step
                ' left the message empty and threw nothing.
                scp.Complete()
            End Using
        Catch ex As Exception
            ' Any exception, from the lookup or from inside the scope, is turned into the message
            ' string and not rethrown.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first entity whose main-table PrjNr matches, or Nothing when none matches or an
    ''' error occurs; with several matches, which row is first is left to the database because the
    ''' select has no ordering.
    ''' </summary>
    Public Function GetByPrjNr(ByVal pstrPrjNr As String,
                               ByRef prefstrErrMsg As String) As Entities.PrjVormaske
        Dim objEntity As Entities.PrjVormaske = Nothing
        prefstrErrMsg = ""
        Try
            ' For "P1" this yields "where (PrjVor.[PrjNr] = @PrjNr)"; for an empty or Nothing
            ' number it yields "where (PrjVor.[PrjNr] = @PrjNr or PrjVor.[PrjNr] is null)", so
            ' rows with a NULL project number also match.
            Dim strAddSQL As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" &
                                        If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("PrjNr", pstrPrjNr)
            Dim lstEntities As List(Of Entities.PrjVormaske) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
            ' An empty list, which GetList also returns on failure, leaves objEntity as Nothing;
            ' the caller tells the two cases apart through prefstrErrMsg.
            If lstEntities.Count > 0 Then
                objEntity = lstEntities(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return objEntity
    End Function

    ''' <summary>
    ''' Same shape as GetByPrjNr but keyed on the main table's RecordNr, which needs no null
    ''' handling because the parameter is an Int32.
    ''' </summary>
    Public Function GetByRecordNr(ByVal pintRecordNr As Int32,
                                  ByRef prefstrErrMsg As String) As Entities.PrjVormaske
        Dim objEntity As Entities.PrjVormaske = Nothing
        prefstrErrMsg = ""
        Try
            ' The column is qualified with the PrjVor alias, so RecordNr is taken from the main
            ' table.
            Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            Dim lstEntities As List(Of Entities.PrjVormaske) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                objEntity = lstEntities(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return objEntity
    End Function

	''' <summary>
	''' Every read funnels through here: the caller's where text is appended to the cached join
	''' select, and each row is turned into an entity by CreateEntityFromDataReader.
	''' </summary>
	Private Function GetList(ByVal pstrAddSQL As String,
							 ByVal pdicParams As Dictionary(Of String, Object),
							 ByRef prefstrErrMsg As String) As List(Of Entities.PrjVormaske)
		Dim lstEntities As New List(Of Entities.PrjVormaske)
		prefstrErrMsg = ""
		Try
			' A single space always separates the select from the where text; with an empty where
			' text the trailing space is harmless and all rows are returned.
			Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
			lstEntities = DA.DBSelect(DBName,
								strSQL,
								pdicParams,
								AddressOf CreateEntityFromDataReader,
								Nothing).OfType(Of Entities.PrjVormaske).ToList
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
		End Try
		' On an exception the list created at the start is returned empty, so callers never get
		' Nothing from this method.
		Return lstEntities
	End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.PrjVormaske)
        ' Passing an empty where text and no parameters selects every row, limited only by the
        ' PropertiesFilter in the select list.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

	''' <summary>
	''' Same null-aware matching as GetByPrjNr, applied to HNr: an empty or Nothing value also
	''' returns rows whose HNr is NULL, and the whole list is returned.
	''' </summary>
	Public Function GetListByHNr(ByVal pstrHNr As String,
								 ByRef prefstrErrMsg As String) As List(Of Entities.PrjVormaske)
		prefstrErrMsg = ""
		Try
			' For "K7" this builds "where (PrjVor.[HNr] = @HNr)"; for "" the clause gains " or
			' PrjVor.[HNr] is null".
			Dim strAddSQL As String = "where (" & TableAlias & ".[HNr] = @HNr" &
										If(String.IsNullOrEmpty(pstrHNr), " or " & TableAlias & ".[HNr] is null)", ")")
			Dim dicParams As New Dictionary(Of String, Object)
			dicParams.Add("HNr", pstrHNr)
			Return Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			' Returns an empty list, not Nothing, so callers can always iterate over the result.
			Return New List(Of Entities.PrjVormaske)
		End Try
	End Function

	''' <summary>
	''' Returns all rows whose PrjNr equals any entry of the list, using one OR term per entry;
	''' unlike the single-value lookups there is no NULL matching.
	''' </summary>
	Public Function GetListByPrjNrList(ByVal plisPrjNrList As Generic.List(Of String),
										ByRef prefstrErrMsg As String) As List(Of Entities.PrjVormaske)
		' Thrown before the Try, so a null list reaches the caller as an exception instead of a
		' message.
		If plisPrjNrList Is Nothing Then Throw New ArgumentNullException("plisPrjNrList")
		prefstrErrMsg = ""
		Try
			' Without this early return an empty list would leave "where (", and cutting four
			' characters would produce "whe)", an invalid query.
			If plisPrjNrList.Count = 0 Then Return New List(Of Entities.PrjVormaske)
			Dim strAddSQL As String = "where ("
			Dim dicParams As New Dictionary(Of String, Object)
			Dim i As Int32 = 0
			For Each strPrjNr As String In plisPrjNrList
				i += 1
				' Each entry gets a numbered parameter starting at 1; duplicates in the input just
				' add redundant OR terms and do not repeat rows.
				strAddSQL &= TableAlias & ".[PrjNr] = @PrjNr" & i.ToString & " or "
				dicParams.Add("PrjNr" & i.ToString, strPrjNr)
			Next
			' Cuts the trailing " or ", four characters, and closes the bracket: for ["A", "B"]
			' the result is "where (PrjVor.[PrjNr] = @PrjNr1 or PrjVor.[PrjNr] = @PrjNr2)".
			strAddSQL = strAddSQL.Substring(0, strAddSQL.Length - 4) & ")"
			Return Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
		Catch ex As Exception
			prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
			Return New List(Of Entities.PrjVormaske)
		End Try
	End Function

    ''' <summary>
    ''' Inserts the main row, then updates or inserts the second-table row for the same project
    ''' number, and finally writes both record numbers back into pEntity; a failure leaves the
    ''' message set and stops at the failing step.
    ''' </summary>
    Public Sub Insert(ByVal pEntity As Entities.PrjVormaske,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The cached insert reflects the current PropertiesFilter, so only the selected
            ' main-table columns are written.
            Dim strSQL As String = SQLInsertString
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' The insert statement has no @RecordNr placeholder, so the key is removed to keep
            ' parameters and placeholders matching.
            dicParams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, dicParams)
            ' A second-table row for the project may already exist, so its presence decides
            ' between update and insert.
            strSQL = "select count(*) from " & DA.GetTableName(DBName, TableName2) &
                         " where PrjNr2 = @PrjNr"
            dicParams.Clear()
            dicParams.Add("PrjNr", pEntity.PrjRepNr)
            ' A count above zero means at least one row with this PrjNr2 exists, and all such rows
            ' receive the same update.
            If Classes.DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams)) > 0 Then
                strSQL = SQLUpdateString2
                ' The row is found by the main project number in @PrjNr, while [PrjNr2] in the set
                ' list, if the filter includes it, is written from the entity's own PrjNr2.
                strSQL &= " where [PrjNr2] = @PrjNr"
                dicParams = CreateParamsDictFromEntity2(pEntity)
                dicParams.Add("PrjNr", pEntity.PrjRepNr)
                dicParams.Remove("RecordNr2")
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Else
                ' No row exists yet, so the second-table insert is used, with PrjNr2 taken from
                ' the entity rather than from PrjRepNr.
                strSQL = SQLInsertString2
                dicParams = CreateParamsDictFromEntity2(pEntity)
                dicParams.Remove("RecordNr2")
                DA.DBNonQuery(DBName, strSQL, dicParams)
            End If
            ' RecordNr was left out of the insert, so its value is read back by project number; if
            ' several main rows share that number, the value comes from whichever row DBScalar
            ' returns.
            strSQL = "select RecordNr from " & DA.GetTableName(DBName, TableName) &
                         " where PrjNr = @PrjNr"
            dicParams.Clear()
            dicParams.Add("PrjNr", pEntity.PrjRepNr)
            pEntity.RecordNr = Classes.DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
            ' RecordNr2 is read back the same way, so pEntity carries both keys after a successful
            ' insert.
            strSQL = "select RecordNr2 from " & DA.GetTableName(DBName, TableName2) &
                         " where PrjNr2 = @PrjNr"
            dicParams.Clear()
            dicParams.Add("PrjNr", pEntity.PrjRepNr)
            pEntity.RecordNr2 = Classes.DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
        Catch ex As Exception
            ' An exception in any step, including the read-back queries, ends the method with the
            ' message set; statements already run are not undone here.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the main row identified by pEntity.RecordNr and then keeps the second-table row in
    ''' step, updating it or creating it as needed; when no main row has that RecordNr, nothing is
    ''' written and no message is set.
    ''' </summary>
    Public Sub Update(ByVal pEntity As Entities.PrjVormaske,
                      ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' The existence check runs first, so the rest of the method is skipped for a RecordNr
            ' that is not in the main table.
            Dim strSQL As String = "select count(*) from " & DA.GetTableName(DBName, TableName) &
                         " where RecordNr = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pEntity.RecordNr)
            If Classes.DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams)) > 0 Then
                ' The where clause appended here is what limits the cached update, which has none
                ' of its own, to a single record.
                strSQL = SQLUpdateString
                strSQL &= " where [RecordNr] = @RecordNr"
                Dim dicEntityParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed and added again further down, so it appears once whether or
                ' not the filter included it, and Dictionary.Add does not fail on a duplicate key.
                dicEntityParams.Remove("RecordNr")
                dicParams.Clear()
                ' Copying into the emptied dictionary keeps the one object used for the existence
                ' check, now holding the entity values.
                dicEntityParams.ToList.ForEach(Sub(kvp) dicParams.Add(kvp.Key, kvp.Value))
                ' Added explicitly to bind @RecordNr in the where clause, even when the filter
                ' left RecordNr out of the entity parameters.
                dicParams.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
                ' When the filter passes no Vormaske2 column besides RecordNr2, there is nothing
                ' to write to the second table.
                Dim dicParams2 As Dictionary(Of String, Object) = CreateParamsDictFromEntity2(pEntity)
                dicParams2.Remove("RecordNr2")
                If dicParams2.Count = 0 Then Exit Sub
                ' The second table is looked up by the main project number, the same rule Insert
                ' uses.
                strSQL = "select count(*) from " & DA.GetTableName(DBName, TableName2) &
                         " where PrjNr2 = @PrjNr"
                dicParams.Clear()
                dicParams.Add("PrjNr", pEntity.PrjRepNr)
                ' An existing row is updated in place; all rows sharing this PrjNr2 receive the
                ' same values.
                If Classes.DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams)) > 0 Then
                    strSQL = SQLUpdateString2
                    strSQL &= " where [PrjNr2] = @PrjNr"
                    dicParams = CreateParamsDictFromEntity2(pEntity)
                    dicParams.Add("PrjNr", pEntity.PrjRepNr)
                    dicParams.Remove("RecordNr2")
                    DA.DBNonQuery(DBName, strSQL, dicParams)
                Else
                    ' No row exists yet for this project, so Update creates one instead of
                    ' skipping the second table.
                    strSQL = SQLInsertString2
                    dicParams = CreateParamsDictFromEntity2(pEntity)
                    dicParams.Remove("RecordNr2")
                    DA.DBNonQuery(DBName, strSQL, dicParams)
                End If
            End If
        Catch ex As Exception
            ' Any exception ends the method with the message set; the main-table update may
            ' already have been executed at that point.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

End Class
End Namespace
