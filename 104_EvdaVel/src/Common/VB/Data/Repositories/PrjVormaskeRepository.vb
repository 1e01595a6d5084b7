' Loads and saves project records split over two tables, Vormaske and Vormaske2, which are joined
' where Vormaske.PrjNr equals Vormaske2.PrjNr2. Two static column maps, narrowed by the
' per-instance PropertiesFilter, drive every generated SQL string, the parameter dictionaries and
' the reader mapping. The SQL strings are cached until the filter changes. Reads append a where
' clause to the cached left-join select and turn rows into PrjVormaske objects through
' alias-prefixed column names. Insert and Update write the main row and then update or insert the
' Vormaske2 row. Delete also removes sync entries and positions inside a transaction scope.
' Failures come back as text in a ByRef message string.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

    ''' <summary>
    ''' Repository for PrjVormaske entities. Each instance holds one DataAccess and one column
    ''' filter, so instances with different filters build and cache different SQL while sharing the
    ''' same static column maps.
    ''' </summary>
    Public Class PrjVormaskeRepository

        ''' <summary>
        ''' Data access object from the constructor. Every query, every table-name lookup and every
        ''' nested repository in this class goes through it.
        ''' </summary>
        Private _DA As DataAccess

        ''' <summary>
        ''' Map keys to read or write. When it is empty, all columns of both maps take part.
        ''' Otherwise only the keys listed here appear in the select, insert and update SQL and in
        ''' the parameter dictionaries. Keys are the left-hand names of DBColumnMapping and
        ''' DBColumnMapping2, such as "PrjNr" or "HEMail", not entity property names such as
        ''' PrjRepNr. Every change clears the cached SQL strings through the CollectionChanged
        ''' handler.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)

#Region "SQL Strings"

        ''' <summary>
        ''' Backing field for the shared main-table map. It stays Nothing until DBColumnMapping is
        ''' first read and is then shared by all instances.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Maps each key to its Vormaske column name. Each key is also used as the @ placeholder
        ''' and, prefixed with TableAlias, as the select alias. The generated statements list
        ''' columns in this map's enumeration order.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built on first access and reused afterwards. The filter never changes this map;
                ' it is applied to per-statement copies.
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
                        ' The only entry whose key differs from its column. The column name
                        ' contains a space, so SQL brackets it as [Technischer Leiter], while the
                        ' placeholder and alias use the underscore form: @Technischer_Leiter and
                        ' PrjVorTechnischer_Leiter.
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
        ''' Lazily filled backing field for DBColumnMapping2, shared by all instances.
        ''' </summary>
        Private Shared _DBColumnMapping2 As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Same scheme for the companion table Vormaske2, built on first read. RecordNr2 is its row
        ''' number, and PrjNr2 holds the project number that the select joins on.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping2 As Dictionary(Of String, String)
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
        ''' An empty string marks the cache as stale. The filter event handler resets it so the
        ''' getter rebuilds on its next read.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' A copy is filtered instead of the shared map, so narrowing one
                        ' instance's filter never changes what other instances generate.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' The insert never writes RecordNr; Insert reads it back afterwards by PrjNr.
                    ' Removing a key that is not present does nothing, so this also works when the
                    ' filter already excludes RecordNr.
                    dicDBColumnMapping.Remove("RecordNr")
                    ' Values and Keys of one dictionary enumerate in the same order, so the nth
                    ' column lines up with the nth @ parameter.
                    Dim Column As List(Of String) = dicDBColumnMapping.Values.ToList
                    Dim Param As List(Of String) = dicDBColumnMapping.Keys.ToList
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' Each column is bracketed, so a name with a space such as Technischer Leiter
                    ' reads as a single identifier.
                    strSQL.Append(" ([" & String.Join("], [", Column) & "])")
                    ' Placeholders use the map keys, which CreateParamsDictFromEntity also uses as
                    ' dictionary keys. The same filter therefore yields matching placeholders and
                    ' parameters.
                    strSQL.Append(" values (@" & String.Join(", @", Param) & ")")
                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property
        ''' <summary>
        ''' Stale marker for the Vormaske2 insert, cleared together with the other caches.
        ''' </summary>
        Private _SQLInsertString2 As String = ""
        ''' <summary>
        ''' Cached insert for Vormaske2, built like SQLInsertString from DBColumnMapping2 and the
        ''' same filter. PrjNr2 is an ordinary column here, so the inserted link value comes from
        ''' the entity's PrjNr2 property.
        ''' </summary>
        Private ReadOnly Property SQLInsertString2 As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString2) Then
                    Dim strSQL As New StringBuilder
                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping2
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr2 is never written; Insert reads it back by PrjNr2 after writing.
                    dicDBColumnMapping.Remove("RecordNr2")
                    Dim Column As List(Of String) = dicDBColumnMapping.Values.ToList
                    Dim Param As List(Of String) = dicDBColumnMapping.Keys.ToList
                    ' Targets TableName2 under the same database name as the main table.
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName2))
                    strSQL.Append(" ([" & String.Join("], [", Column) & "])")
                    strSQL.Append(" values (@" & String.Join(", @", Param) & ")")
                    _SQLInsertString2 = strSQL.ToString
                End If
                Return _SQLInsertString2
            End Get
        End Property

        ''' <summary>
        ''' Stale marker for the joined select.
        ''' </summary>
        Private _SQLSelectString As String = ""
        ''' <summary>
        ''' Cached select over both tables without a where clause; GetList appends one. Each column
        ''' is aliased as table alias plus map key, which are the names CreateEntityFromDataReader
        ''' looks for. With an empty filter, every column of both maps is listed.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    'Select Felder
                    Dim strSQL As New StringBuilder
                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' The filter is applied to both maps at once. A filter holding only main-table
                    ' keys selects no Vormaske2 columns, but the join below stays in the
                    ' statement.
                    Dim dicDBColumnMapping2 As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping2
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicDBColumnMapping2.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    strSQL.Append("select ")
                    'Columns
                    For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
                        ' Example: key PrjNr gives PrjVor.[PrjNr] as [PrjVorPrjNr], and key
                        ' Technischer_Leiter gives PrjVor.[Technischer Leiter] as
                        ' [PrjVorTechnischer_Leiter].
                        strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping2
                        ' Example: key HEMail gives PrjVor2.[HEMail] as [PrjVor2HEMail]. No
                        ' main-table key begins with "2", so the PrjVor and PrjVor2 prefixes
                        ' cannot produce the same alias.
                        strSQL.Append(TableAlias2 & ".[" & kvp.Value & "] as [" & TableAlias2 & kvp.Key & "], ")
                    Next
                    ' Drops the trailing comma and space left by the last appended column.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    ' The left join keeps every Vormaske row even when no Vormaske2 row has its
                    ' project number; the Vormaske2 columns then come back as DBNull. A Vormaske
                    ' row that matches several Vormaske2 rows appears once per match.
                    strSQL.Append(" left join " & DA.GetTableName(DBName, TableName2) & " as " & TableAlias2)
                    strSQL.Append(" on " & TableAlias & ".PrjNr = " & TableAlias2 & ".PrjNr2")
                    ' Kept until the next filter change clears it.
                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Stale marker for the main update prefix.
        ''' </summary>
        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr identifies the row in the where clause that Update appends, and it
                    ' never appears in the set list.
                    dicDBColumnMapping.Remove("RecordNr")
                    strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
                        ' Bracketed column on the left, key placeholder on the right. For
                        ' Technischer_Leiter this gives [Technischer Leiter]=@Technischer_Leiter.
                        strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Removes the trailing comma and space after the last assignment.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        ''' <summary>
        ''' Stale marker for the Vormaske2 update prefix.
        ''' </summary>
        Private _SQLUpdateString2 As String = ""
        Private ReadOnly Property SQLUpdateString2 As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString2) Then
                    Dim strSQL As New StringBuilder
                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping2
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicDBColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr2 is never assigned by the update.
                    dicDBColumnMapping.Remove("RecordNr2")
                    ' Same database name as the main table, with TableName2 as the target.
                    strSQL.Append("update " & DA.GetTableName(DBName, TableName2) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicDBColumnMapping
                        strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    strSQL.Remove(strSQL.Length - 2, 2)
                    _SQLUpdateString2 = strSQL.ToString
                End If
                Return _SQLUpdateString2
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Stores the data access object and wires the filter, so any later change to the filter
        ''' invalidates this instance's cached SQL.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            _DA = pDA
            ' Removing before adding leaves the handler attached exactly once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Runs on every add, remove, replace or clear of PropertiesFilter. Blanking the five
        ''' caches makes each SQL property rebuild from the new filter on its next read. The shared
        ''' column maps are not touched.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLInsertString2 = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
            _SQLUpdateString2 = String.Empty
        End Sub

        ''' <summary>
        ''' Accessor that all SQL builders and queries use to reach the injected DataAccess.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Row mapper that GetList passes to DA.DBSelect. It looks up each expected column by its
        ''' alias name and assigns the property only when that column is present. Columns left out
        ''' by PropertiesFilter therefore keep the defaults of a new PrjVormaske. Main-table values
        ''' are converted directly and must hold a value convertible to the target type. Vormaske2
        ''' values are skipped when they are DBNull.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As PrjVormaske

            ' Reads all result column names once, so each field can be found by name with IndexOf.
            ' A missing name gives -1 and that property is skipped.
            Dim arrColumnNames As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim i As Integer
            Dim objEntity As New PrjVormaske
            With objEntity
                ' Example: with filter {"RecordNr", "PrjNr"}, only PrjVorRecordNr and PrjVorPrjNr
                ' are in the result, so only RecordNr and PrjRepNr get set.
                i = arrColumnNames.IndexOf(TableAlias & "RecordNr")
                If i >= 0 Then .RecordNr = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjNr")
                ' Several keys differ from the entity property names. PrjNr goes to PrjRepNr.
                ' PrjSuchbegriff, PrjBezeichnung, PrjEDatum, PrjEName, PrjBDatum and PrjBName go
                ' to the property without the Prj prefix.
                If i >= 0 Then .PrjRepNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjSuchbegriff")
                If i >= 0 Then .Suchbegriff = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjBezeichnung")
                If i >= 0 Then .Bezeichnung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjEDatum")
                If i >= 0 Then .EDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjEName")
                If i >= 0 Then .EName = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjBDatum")
                If i >= 0 Then .BDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PrjBName")
                If i >= 0 Then .BName = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Status")
                If i >= 0 Then .Status = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Erledigt")
                If i >= 0 Then .Erledigt = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Lohngruppe")
                If i >= 0 Then .Lohngruppe = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Materialgruppe")
                If i >= 0 Then .Materialgruppe = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Fremdgruppe")
                If i >= 0 Then .Fremdgruppe = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HNr")
                If i >= 0 Then .HNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HAnrede")
                If i >= 0 Then .HAnrede = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HName1")
                If i >= 0 Then .HName1 = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HName2")
                If i >= 0 Then .HName2 = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HName3")
                If i >= 0 Then .HName3 = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HName4")
                If i >= 0 Then .HName4 = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HStraße")
                If i >= 0 Then .HStraße = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HNKZ")
                If i >= 0 Then .HNKZ = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HPLZ")
                If i >= 0 Then .HPLZ = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HOrt")
                If i >= 0 Then .HOrt = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HTelefon")
                If i >= 0 Then .HTelefon = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HFax")
                If i >= 0 Then .HFax = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HMobil")
                If i >= 0 Then .HMobil = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "BNr")
                If i >= 0 Then .BNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "BAdresse")
                If i >= 0 Then .BAdresse = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AngebotAdresse")
                If i >= 0 Then .AngebotAdresse = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "RechnungsAdresse")
                If i >= 0 Then .RechnungsAdresse = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ArchAdresse")
                If i >= 0 Then .ArchAdresse = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AufbestAdresse")
                If i >= 0 Then .AufbestAdresse = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Bestellzeichen")
                If i >= 0 Then .Bestellzeichen = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnschreibenAngebot")
                If i >= 0 Then .AnschreibenAngebot = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "SchlußtextAngebot")
                If i >= 0 Then .SchlußtextAngebot = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnschreibenAuftragsbest")
                If i >= 0 Then .AnschreibenAuftragsbest = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "SchlußtextAuftragsbest")
                If i >= 0 Then .SchlußtextAuftragsbest = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnschreibenRechnung")
                If i >= 0 Then .AnschreibenRechnung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "SchlußtextRechnung")
                If i >= 0 Then .SchlußtextRechnung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MWSt")
                If i >= 0 Then .MWSt = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Werbezeilen1")
                If i >= 0 Then .Werbezeilen1 = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Werbezeilen2")
                If i >= 0 Then .Werbezeilen2 = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Endwert")
                If i >= 0 Then .Endwert = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "RechnungsNr")
                If i >= 0 Then .RechnungsNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "RechnungsDatum")
                If i >= 0 Then .RechnungsDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GutschriftNr")
                If i >= 0 Then .GutschriftNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ZBedSkontoZeit")
                If i >= 0 Then .ZBedSkontoZeit = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ZBedSkonto")
                If i >= 0 Then .ZBedSkonto = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ZBedFrist")
                If i >= 0 Then .ZBedFrist = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ZBedText")
                If i >= 0 Then .ZBedText = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "LBed")
                If i >= 0 Then .LBed = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AuszuführendeArbeiten")
                If i >= 0 Then .AuszuführendeArbeiten = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Lieferung")
                If i >= 0 Then .Lieferung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Material")
                If i >= 0 Then .Material = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Zeit")
                If i >= 0 Then .Zeit = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Bemerkung")
                If i >= 0 Then .Bemerkung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Fahrtpauschale")
                If i >= 0 Then .Fahrtpauschale = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PosStart")
                If i >= 0 Then .PosStart = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "PosErhöhen")
                If i >= 0 Then .PosErhöhen = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "TitelStart")
                If i >= 0 Then .TitelStart = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "TitelErhöhen")
                If i >= 0 Then .TitelErhöhen = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GewerkStart")
                If i >= 0 Then .GewerkStart = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GewerkErhöhen")
                If i >= 0 Then .GewerkErhöhen = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "LosStart")
                If i >= 0 Then .LosStart = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "LosErhöhen")
                If i >= 0 Then .LosErhöhen = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AutoNr")
                If i >= 0 Then .AutoNr = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GAEBIMPOFile")
                If i >= 0 Then .GAEBIMPOFile = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Wiedervorlage")
                If i >= 0 Then .Wiedervorlage = CDate(pDataReader(i))
                ' The alias uses the key with its underscore, not the bracketed column name with a
                ' space.
                i = arrColumnNames.IndexOf(TableAlias & "Technischer_Leiter")
                If i >= 0 Then .Technischer_Leiter = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Projektart")
                If i >= 0 Then .Projektart = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Auftragseingang")
                If i >= 0 Then .Auftragseingang = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AusführungGeplantVon")
                If i >= 0 Then .AusführungGeplantVon = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AusführungGeplantBis")
                If i >= 0 Then .AusführungGeplantBis = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AbnahmeAm")
                If i >= 0 Then .AbnahmeAm = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AusführungIstVon")
                If i >= 0 Then .AusführungIstVon = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AusführungIstBis")
                If i >= 0 Then .AusführungIstBis = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Volumen")
                If i >= 0 Then .Volumen = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Angebotsabgabe")
                If i >= 0 Then .Angebotsabgabe = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Zuschlagsfrist")
                If i >= 0 Then .Zuschlagsfrist = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Wetterabhängig")
                If i >= 0 Then .Wetterabhängig = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "DruckNotizAngebot")
                If i >= 0 Then .DruckNotizAngebot = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "DruckNotizAuftragsbest")
                If i >= 0 Then .DruckNotizAuftragsbest = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "DruckNotizRechnung")
                If i >= 0 Then .DruckNotizRechnung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AuslBetrag")
                If i >= 0 Then .AuslBetrag = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AuslBerechnung")
                If i >= 0 Then .AuslBerechnung = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "LohnMatgruppenausLV")
                If i >= 0 Then .LohnMatgruppenausLV = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Sachbearbeiter")
                If i >= 0 Then .Sachbearbeiter = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Rundung")
                If i >= 0 Then .Rundung = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Streckenpreis")
                If i >= 0 Then .Streckenpreis = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "DBVersion")
                If i >= 0 Then .DBVersion = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "KorrekturNotwendig")
                If i >= 0 Then .KorrekturNotwendig = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Gebäudebezeichnung")
                If i >= 0 Then .Gebäudebezeichnung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Verfügungsbetrag")
                If i >= 0 Then .Verfügungsbetrag = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "SAPAngebotsNr")
                If i >= 0 Then .SAPAngebotsNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnsprechpartnerNr")
                If i >= 0 Then .AnsprechpartnerNr = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Kontierungsobjekt")
                If i >= 0 Then .Kontierungsobjekt = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "LetztenPreisVerwenden")
                If i >= 0 Then .LetztenPreisVerwenden = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Musterprojekt")
                If i >= 0 Then .Musterprojekt = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Gebäudetyp")
                If i >= 0 Then .Gebäudetyp = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ProjektGesperrt")
                If i >= 0 Then .ProjektGesperrt = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ZeitZuschlag")
                If i >= 0 Then .ZeitZuschlag = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Projektgruppe")
                If i >= 0 Then .Projektgruppe = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GewaehrleistungProz")
                If i >= 0 Then .GewaehrleistungProz = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GewaehrleistungBez")
                If i >= 0 Then .GewaehrleistungBez = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "GewaehrleistungDatum")
                If i >= 0 Then .GewaehrleistungDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonJobERP")
                If i >= 0 Then .MareonJobERP = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonEP")
                If i >= 0 Then .MareonEP = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnschreibenDeckblattAngebot")
                If i >= 0 Then .AnschreibenDeckblattAngebot = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnschreibenDeckblattRechnung")
                If i >= 0 Then .AnschreibenDeckblattRechnung = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Privatkunde")
                If i >= 0 Then .Privatkunde = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AktVariante")
                If i >= 0 Then .AktVariante = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "HStadtteil")
                If i >= 0 Then .HStadtteil = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "Kostenstelle")
                If i >= 0 Then .Kostenstelle = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "ObjektwertPlan")
                If i >= 0 Then .ObjektwertPlan = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "KurztextWV")
                If i >= 0 Then .KurztextWV = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "LieferDatum")
                If i >= 0 Then .LieferDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AnschreibenDeckblattAuftragsbest")
                If i >= 0 Then .AnschreibenDeckblattAuftragsbest = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "AngebotGueltigDatum")
                If i >= 0 Then .AngebotGueltigDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonUNR")
                If i >= 0 Then .MareonUNR = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonSubUNR")
                If i >= 0 Then .MareonSubUNR = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonPN")
                If i >= 0 Then .MareonPN = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonSchaetzkosten")
                If i >= 0 Then .MareonSchaetzkosten = CDbl(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonChangeDate")
                If i >= 0 Then .MareonChangeDate = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonInvoiceNr")
                If i >= 0 Then .MareonInvoiceNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias & "MareonAuftragsart")
                If i >= 0 Then .MareonAuftragsart = CInt(pDataReader(i))

                ' Vormaske2 fields get a DBNull check because the left join returns null in every
                ' Vormaske2 column when the project has no Vormaske2 row. Those properties then
                ' keep their defaults.
                i = arrColumnNames.IndexOf(TableAlias2 & "RecordNr2")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .RecordNr2 = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "PrjNr2")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .PrjNr2 = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "Synchronisierung")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .Synchronisierung = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "IstSynchronisiert")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .IstSynchronisiert = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "HEMail")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .HEMail = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "HMobil2")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .HMobil2 = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "WartungPrjNr")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .WartungPrjNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "WartungsProjekt")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .WartungsProjekt = CBool(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "WartungsIntervall")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .WartungsIntervall = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "WartungsErinnerungTageVor")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .WartungsErinnerungTageVor = CInt(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "WartungFolgeDatum")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .WartungFolgeDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "WartungAuftrNr")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .WartungAuftrNr = CStr(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "ArbAufDruckDatum")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .ArbAufDruckDatum = CDate(pDataReader(i))
                i = arrColumnNames.IndexOf(TableAlias2 & "VarPrjSpez")
                If i >= 0 AndAlso Not IsDBNull(pDataReader(i)) Then .VarPrjSpez = CBool(pDataReader(i))

            End With

            ' Only the fields present in the result set are filled in the returned object.
            Return objEntity

        End Function

        ''' <summary>
        ''' Builds the parameters for the Vormaske insert and update. Keys match the @ placeholders
        ''' of SQLInsertString and SQLUpdateString and pass the same filter test, so both sides hold
        ''' the same names once callers remove or re-add RecordNr. Values are read straight from the
        ''' entity's properties.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As PrjVormaske) As Dictionary(Of String, Object)

            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                ' RecordNr is included when the filter allows it. Insert removes it, and Update
                ' removes it and adds it back for the where clause.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                ' Parameter PrjNr carries the entity's PrjRepNr property, not a property named
                ' PrjNr.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjRepNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjSuchbegriff") Then .Add("PrjSuchbegriff", pEntity.Suchbegriff)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjBezeichnung") Then .Add("PrjBezeichnung", pEntity.Bezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjEDatum") Then .Add("PrjEDatum", pEntity.EDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjEName") Then .Add("PrjEName", pEntity.EName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjBDatum") Then .Add("PrjBDatum", pEntity.BDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjBName") Then .Add("PrjBName", pEntity.BName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Status") Then .Add("Status", pEntity.Status)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erledigt") Then .Add("Erledigt", pEntity.Erledigt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then .Add("Lohngruppe", pEntity.Lohngruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialgruppe") Then .Add("Materialgruppe", pEntity.Materialgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fremdgruppe") Then .Add("Fremdgruppe", pEntity.Fremdgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HNr") Then .Add("HNr", pEntity.HNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HAnrede") Then .Add("HAnrede", pEntity.HAnrede)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName1") Then .Add("HName1", pEntity.HName1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName2") Then .Add("HName2", pEntity.HName2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName3") Then .Add("HName3", pEntity.HName3)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName4") Then .Add("HName4", pEntity.HName4)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HStraße") Then .Add("HStraße", pEntity.HStraße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HNKZ") Then .Add("HNKZ", pEntity.HNKZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HPLZ") Then .Add("HPLZ", pEntity.HPLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HOrt") Then .Add("HOrt", pEntity.HOrt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HTelefon") Then .Add("HTelefon", pEntity.HTelefon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HFax") Then .Add("HFax", pEntity.HFax)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HMobil") Then .Add("HMobil", pEntity.HMobil)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BNr") Then .Add("BNr", pEntity.BNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BAdresse") Then .Add("BAdresse", pEntity.BAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngebotAdresse") Then .Add("AngebotAdresse", pEntity.AngebotAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsAdresse") Then .Add("RechnungsAdresse", pEntity.RechnungsAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchAdresse") Then .Add("ArchAdresse", pEntity.ArchAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufbestAdresse") Then .Add("AufbestAdresse", pEntity.AufbestAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bestellzeichen") Then .Add("Bestellzeichen", pEntity.Bestellzeichen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenAngebot") Then .Add("AnschreibenAngebot", pEntity.AnschreibenAngebot)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchlußtextAngebot") Then .Add("SchlußtextAngebot", pEntity.SchlußtextAngebot)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenAuftragsbest") Then .Add("AnschreibenAuftragsbest", pEntity.AnschreibenAuftragsbest)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchlußtextAuftragsbest") Then .Add("SchlußtextAuftragsbest", pEntity.SchlußtextAuftragsbest)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenRechnung") Then .Add("AnschreibenRechnung", pEntity.AnschreibenRechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchlußtextRechnung") Then .Add("SchlußtextRechnung", pEntity.SchlußtextRechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWSt") Then .Add("MWSt", pEntity.MWSt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen1") Then .Add("Werbezeilen1", pEntity.Werbezeilen1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Werbezeilen2") Then .Add("Werbezeilen2", pEntity.Werbezeilen2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Endwert") Then .Add("Endwert", pEntity.Endwert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsNr") Then .Add("RechnungsNr", pEntity.RechnungsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsDatum") Then .Add("RechnungsDatum", pEntity.RechnungsDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GutschriftNr") Then .Add("GutschriftNr", pEntity.GutschriftNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedSkontoZeit") Then .Add("ZBedSkontoZeit", pEntity.ZBedSkontoZeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedSkonto") Then .Add("ZBedSkonto", pEntity.ZBedSkonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedFrist") Then .Add("ZBedFrist", pEntity.ZBedFrist)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZBedText") Then .Add("ZBedText", pEntity.ZBedText)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LBed") Then .Add("LBed", pEntity.LBed)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuszuführendeArbeiten") Then .Add("AuszuführendeArbeiten", pEntity.AuszuführendeArbeiten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lieferung") Then .Add("Lieferung", pEntity.Lieferung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Material") Then .Add("Material", pEntity.Material)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Zeit") Then .Add("Zeit", pEntity.Zeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fahrtpauschale") Then .Add("Fahrtpauschale", pEntity.Fahrtpauschale)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosStart") Then .Add("PosStart", pEntity.PosStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosErhöhen") Then .Add("PosErhöhen", pEntity.PosErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TitelStart") Then .Add("TitelStart", pEntity.TitelStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TitelErhöhen") Then .Add("TitelErhöhen", pEntity.TitelErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewerkStart") Then .Add("GewerkStart", pEntity.GewerkStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewerkErhöhen") Then .Add("GewerkErhöhen", pEntity.GewerkErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LosStart") Then .Add("LosStart", pEntity.LosStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LosErhöhen") Then .Add("LosErhöhen", pEntity.LosErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AutoNr") Then .Add("AutoNr", pEntity.AutoNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GAEBIMPOFile") Then .Add("GAEBIMPOFile", pEntity.GAEBIMPOFile)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Wiedervorlage") Then .Add("Wiedervorlage", pEntity.Wiedervorlage)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Technischer_Leiter") Then .Add("Technischer_Leiter", pEntity.Technischer_Leiter)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projektart") Then .Add("Projektart", pEntity.Projektart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Auftragseingang") Then .Add("Auftragseingang", pEntity.Auftragseingang)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungGeplantVon") Then .Add("AusführungGeplantVon", pEntity.AusführungGeplantVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungGeplantBis") Then .Add("AusführungGeplantBis", pEntity.AusführungGeplantBis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AbnahmeAm") Then .Add("AbnahmeAm", pEntity.AbnahmeAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungIstVon") Then .Add("AusführungIstVon", pEntity.AusführungIstVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AusführungIstBis") Then .Add("AusführungIstBis", pEntity.AusführungIstBis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Volumen") Then .Add("Volumen", pEntity.Volumen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Angebotsabgabe") Then .Add("Angebotsabgabe", pEntity.Angebotsabgabe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Zuschlagsfrist") Then .Add("Zuschlagsfrist", pEntity.Zuschlagsfrist)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Wetterabhängig") Then .Add("Wetterabhängig", pEntity.Wetterabhängig)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckNotizAngebot") Then .Add("DruckNotizAngebot", pEntity.DruckNotizAngebot)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckNotizAuftragsbest") Then .Add("DruckNotizAuftragsbest", pEntity.DruckNotizAuftragsbest)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckNotizRechnung") Then .Add("DruckNotizRechnung", pEntity.DruckNotizRechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslBetrag") Then .Add("AuslBetrag", pEntity.AuslBetrag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuslBerechnung") Then .Add("AuslBerechnung", pEntity.AuslBerechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnMatgruppenausLV") Then .Add("LohnMatgruppenausLV", pEntity.LohnMatgruppenausLV)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Sachbearbeiter") Then .Add("Sachbearbeiter", pEntity.Sachbearbeiter)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rundung") Then .Add("Rundung", pEntity.Rundung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Streckenpreis") Then .Add("Streckenpreis", pEntity.Streckenpreis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DBVersion") Then .Add("DBVersion", pEntity.DBVersion)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KorrekturNotwendig") Then .Add("KorrekturNotwendig", pEntity.KorrekturNotwendig)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gebäudebezeichnung") Then .Add("Gebäudebezeichnung", pEntity.Gebäudebezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Verfügungsbetrag") Then .Add("Verfügungsbetrag", pEntity.Verfügungsbetrag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SAPAngebotsNr") Then .Add("SAPAngebotsNr", pEntity.SAPAngebotsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnsprechpartnerNr") Then .Add("AnsprechpartnerNr", pEntity.AnsprechpartnerNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kontierungsobjekt") Then .Add("Kontierungsobjekt", pEntity.Kontierungsobjekt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LetztenPreisVerwenden") Then .Add("LetztenPreisVerwenden", pEntity.LetztenPreisVerwenden)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Musterprojekt") Then .Add("Musterprojekt", pEntity.Musterprojekt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gebäudetyp") Then .Add("Gebäudetyp", pEntity.Gebäudetyp)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektGesperrt") Then .Add("ProjektGesperrt", pEntity.ProjektGesperrt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZeitZuschlag") Then .Add("ZeitZuschlag", pEntity.ZeitZuschlag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projektgruppe") Then .Add("Projektgruppe", pEntity.Projektgruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewaehrleistungProz") Then .Add("GewaehrleistungProz", pEntity.GewaehrleistungProz)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewaehrleistungBez") Then .Add("GewaehrleistungBez", pEntity.GewaehrleistungBez)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewaehrleistungDatum") Then .Add("GewaehrleistungDatum", pEntity.GewaehrleistungDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonJobERP") Then .Add("MareonJobERP", pEntity.MareonJobERP)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonEP") Then .Add("MareonEP", pEntity.MareonEP)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenDeckblattAngebot") Then .Add("AnschreibenDeckblattAngebot", pEntity.AnschreibenDeckblattAngebot)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenDeckblattRechnung") Then .Add("AnschreibenDeckblattRechnung", pEntity.AnschreibenDeckblattRechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Privatkunde") Then .Add("Privatkunde", pEntity.Privatkunde)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AktVariante") Then .Add("AktVariante", pEntity.AktVariante)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HStadtteil") Then .Add("HStadtteil", pEntity.HStadtteil)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kostenstelle") Then .Add("Kostenstelle", pEntity.Kostenstelle)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ObjektwertPlan") Then .Add("ObjektwertPlan", pEntity.ObjektwertPlan)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KurztextWV") Then .Add("KurztextWV", pEntity.KurztextWV)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferDatum") Then .Add("LieferDatum", pEntity.LieferDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnschreibenDeckblattAuftragsbest") Then .Add("AnschreibenDeckblattAuftragsbest", pEntity.AnschreibenDeckblattAuftragsbest)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngebotGueltigDatum") Then .Add("AngebotGueltigDatum", pEntity.AngebotGueltigDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonUNR") Then .Add("MareonUNR", pEntity.MareonUNR)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonSubUNR") Then .Add("MareonSubUNR", pEntity.MareonSubUNR)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonPN") Then .Add("MareonPN", pEntity.MareonPN)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonSchaetzkosten") Then .Add("MareonSchaetzkosten", pEntity.MareonSchaetzkosten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonChangeDate") Then .Add("MareonChangeDate", pEntity.MareonChangeDate)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonInvoiceNr") Then .Add("MareonInvoiceNr", pEntity.MareonInvoiceNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonAuftragsart") Then .Add("MareonAuftragsart", pEntity.MareonAuftragsart)
            End With

            Return dicParams

        End Function
        ''' <summary>
        ''' Builds the parameters for the Vormaske2 statements using the same filter rule. Insert
        ''' and Update also check its key list, ignoring RecordNr2, to decide whether any Vormaske2
        ''' column is to be written at all.
        ''' </summary>
        Private Function CreateParamsDictFromEntity2(pEntity As PrjVormaske) As Dictionary(Of String, Object)

            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                ' Callers remove RecordNr2 before running a statement, because the Vormaske2
                ' insert and update never reference it.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr2") Then .Add("RecordNr2", pEntity.RecordNr2)
                ' PrjNr2 comes from the entity's own PrjNr2, not from PrjRepNr. An inserted
                ' Vormaske2 row only joins back to its Vormaske row when the two hold the same
                ' project number.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr2") Then .Add("PrjNr2", pEntity.PrjNr2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Synchronisierung") Then .Add("Synchronisierung", pEntity.Synchronisierung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstSynchronisiert") Then .Add("IstSynchronisiert", pEntity.IstSynchronisiert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HEMail") Then .Add("HEMail", pEntity.HEMail)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HMobil2") Then .Add("HMobil2", pEntity.HMobil2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungPrjNr") Then .Add("WartungPrjNr", pEntity.WartungPrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungsProjekt") Then .Add("WartungsProjekt", pEntity.WartungsProjekt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungsIntervall") Then .Add("WartungsIntervall", pEntity.WartungsIntervall)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungsErinnerungTageVor") Then .Add("WartungsErinnerungTageVor", pEntity.WartungsErinnerungTageVor)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungFolgeDatum") Then .Add("WartungFolgeDatum", pEntity.WartungFolgeDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("WartungAuftrNr") Then .Add("WartungAuftrNr", pEntity.WartungAuftrNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbAufDruckDatum") Then .Add("ArbAufDruckDatum", pEntity.ArbAufDruckDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VarPrjSpez") Then .Add("VarPrjSpez", pEntity.VarPrjSpez)
            End With

            Return dicParams

        End Function

        ''' <summary>
        ''' Database name passed to every DA call and to DA.GetTableName; both tables share it.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Projek"
            End Get
        End Property

        ''' <summary>
        ''' Prefix for main-table aliases in the select. CreateEntityFromDataReader uses the same
        ''' value to look the columns up.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return "PrjVor"
            End Get
        End Property
        ''' <summary>
        ''' Prefix for Vormaske2 aliases, and also the table alias used in the join condition.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias2 As String
            Get
                Return "PrjVor2"
            End Get
        End Property

        ''' <summary>
        ''' Main table. RecordNr is its row number and PrjNr its project number.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Vormaske"
            End Get
        End Property
        ''' <summary>
        ''' Companion table, linked to the main table by PrjNr2.
        ''' </summary>
        Public Shared ReadOnly Property TableName2 As String
            Get
                Return "Vormaske2"
            End Get
        End Property

        ''' <summary>
        ''' Löscht einen Eintrag
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)

            ' Deletes one Vormaske row together with the data tied to its project number: global
            ' sync entries, all project positions and the Vormaske2 rows. The message is cleared
            ' first, so an empty string after the call means every step succeeded.
            prefstrErrMsg = ""

            Dim strSQL As String
            Dim dicParams As Dictionary(Of String, Object)

            Try

                'PrjNr feststellen, da nach dem Löschen nicht mehr zur Verfügung
                strSQL = "select PrjNr from " & DA.GetTableName(DBName, TableName) & " where RecordNr = @RecordNr"
                ' The lookup runs before the transaction scope opens, because every delete after
                ' the sync step keys on its result.
                dicParams = New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                ' If no row has this RecordNr, the main delete further down affects no row.
                Dim strPrjNr As String = DataAccess.CStr(DA.DBScalar(DBName, strSQL, dicParams))

                ' All deletes below share one scope, and Scope.Complete is reached only when every
                ' step succeeded. Each early Return leaves the scope without Complete.
                Using Scope As ITransactionScope = TransactionScopeFactory.CreateScope

                    Dim objGlobalSynchroRepos As New XEvdaVelGlobalSynchroRepository(DA)
                    ' Sync entries are matched by the text "Projekt", a space and the project
                    ' number (for example "Projekt 4711"), together with the firm number that DA
                    ' reports for this database.
                    objGlobalSynchroRepos.DeleteByBezugAufFirmenNr(EnumBezug.Projekt.ToString & " " & strPrjNr, DA.GetFirmenNrFromView(DBName), prefstrErrMsg)
                    ' Stops at the first reported error. Each sub-step reports failures through
                    ' the same ByRef message instead of throwing.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return

                    'alle Positionen löschen
                    Dim ReposPosition As New ProjektPositionRepository(DA)
                    ' Only RecordNr and PrjNr are put in the position repository's filter, since
                    ' the loop needs nothing but each position's RecordNr.
                    ReposPosition.PropertiesFilter.Add("RecordNr")
                    ReposPosition.PropertiesFilter.Add("PrjNr")
                    Dim lisPosition As List(Of ProjektPosition) = ReposPosition.GetListByPrjNr(strPrjNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return
                    For Each objEntity As ProjektPosition In lisPosition
                        ' Positions are deleted one by one through their own repository's Delete.
                        ' Any message it sets ends the whole operation.
                        ReposPosition.Delete(objEntity.RecordNr, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return
                    Next

                    ' Skipped when the project number came back empty, so no Vormaske2 delete runs
                    ' with an empty value.
                    If Not String.IsNullOrEmpty(strPrjNr) Then
                        ' Removes every Vormaske2 row with this project number, not just one.
                        strSQL = "delete from " & DA.GetTableName(DBName, TableName2) & " where [PrjNr2] = @PrjNr2"
                        dicParams.Clear()
                        dicParams.Add("PrjNr2", strPrjNr)
                        DA.DBNonQuery(DBName, strSQL, dicParams)
                    End If

                    ' The main row goes last, after everything keyed on its project number.
                    strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                    dicParams.Clear()
                    dicParams.Add("RecordNr", pintRecordNr)
                    DA.DBNonQuery(DBName, strSQL, dicParams)

                    ' Marks the scope complete. This is reached only when no step returned early
                    ' or threw.
                    Scope.Complete()

                End Using

            Catch ex As Exception
                ' Any exception, including one thrown inside the scope, ends up as message text.
                ' The scope is then disposed without Complete.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Liefert einen bestimmten Eintrag
        ''' </summary>
        Public Function GetByPrjNr(pstrPrjNr As String, ByRef prefstrErrMsg As String) As PrjVormaske

            ' Returns Nothing when no row matches or the query failed. After a failure,
            ' prefstrErrMsg holds the text.
            Dim objEntity As PrjVormaske = Nothing
            prefstrErrMsg = ""

            Try

                ' An empty or Nothing project number also matches rows whose PrjNr is null.
                ' Example: "4711" gives where (PrjVor.[PrjNr] = @PrjNr), while "" gives where
                ' (PrjVor.[PrjNr] = @PrjNr or PrjVor.[PrjNr] is null).
                Dim strAddSQL1 As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("PrjNr", pstrPrjNr)
                ' GetList resets and may fill prefstrErrMsg itself. The Catch here only sees
                ' errors raised outside that call.
                Dim lisEntities As List(Of PrjVormaske) = GetList(strAddSQL1, dicParams, prefstrErrMsg)
                ' Takes the first row of the result. The select has no order by, so with several
                ' matches the database decides which row comes first.
                If lisEntities.Count > 0 Then objEntity = lisEntities(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return objEntity

        End Function
        ''' <summary>
        ''' Liefert einen bestimmten Eintrag
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As PrjVormaske

            ' Returns Nothing when no row matches or GetList reported an error.
            Dim objEntity As PrjVormaske = Nothing
            prefstrErrMsg = ""

            Try

                ' No null branch is needed, because RecordNr is passed as an Integer.
                Dim strAddSQL1 As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Dim lisEntities As List(Of PrjVormaske) = GetList(strAddSQL1, dicParams, prefstrErrMsg)
                ' With a joined result, several rows can share this RecordNr when more than one
                ' Vormaske2 row matches; only the first is kept.
                If lisEntities.Count > 0 Then objEntity = lisEntities(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return objEntity

        End Function

        ''' <summary>
        ''' Liefert eine Liste von Einträgen
        ''' </summary>
        ''' <param name="pstrAddSQL">An die Select-Anweisung anzuhängendes SQL</param>
        ''' <param name="pdicParams">Parameter-Dictionary</param>
        ''' <returns>Liste von Entities</returns>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of PrjVormaske)

            ' Starts as an empty list, so a failed query returns an empty list rather than
            ' Nothing.
            Dim lisEntities As New List(Of PrjVormaske)
            prefstrErrMsg = ""

            Try
                ' pstrAddSQL is appended as raw SQL after the cached select. Callers in this class
                ' pass only a where clause built on TableAlias and supply values through
                ' pdicParams.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' CreateEntityFromDataReader maps each row. OfType keeps only PrjVormaske results
                ' and drops anything else the select call returns.
                lisEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of PrjVormaske).ToList
            Catch ex As Exception
                ' Errors become message text, and the caller sees an empty list with a non-empty
                ' message.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return lisEntities

        End Function
        ''' <summary>
        ''' Liefert alle Einträge
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of PrjVormaske)
            ' An empty add-on and no parameters return every Vormaske row with its joined
            ' Vormaske2 columns.
            Dim lisEntities As List(Of PrjVormaske) = GetList("", Nothing, prefstrErrMsg)
            Return lisEntities
        End Function
        ''' <summary>
        ''' Liefert alle Einträge zu einer HNr
        ''' </summary>
        Public Function GetListByHNr(pstrHNr As String, ByRef prefstrErrMsg As String) As List(Of PrjVormaske)

            ' The message is reset first; an error from GetList arrives through the same ByRef
            ' string.
            prefstrErrMsg = ""
            Dim lisEntities As List(Of PrjVormaske)

            Try
                ' Same null rule as GetByPrjNr: an empty or Nothing HNr also matches rows whose
                ' HNr is null.
                Dim strAddSQL1 As String = "where (" & TableAlias & ".[HNr] = @HNr" & If(String.IsNullOrEmpty(pstrHNr), " or " & TableAlias & ".[HNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("HNr", pstrHNr)
                lisEntities = GetList(strAddSQL1, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                ' Guarantees a non-Nothing list after an exception.
                lisEntities = New List(Of PrjVormaske)
            End Try

            Return lisEntities

        End Function

        ''' <summary>
        ''' Liefert alle Vormaskensätze in <paramref name="plisPrjNrList"/>
        ''' </summary>
        ''' <param name="plisPrjNrList">Liste der zu liefernden Vormaskensätze</param>
        ''' <param name="prefstrErrMsg">Fehlertext oder String.Empty (Rückgabe)</param>
        ''' <returns>Liste der Vormaskensätze</returns>
        Public Function GetListByPrjNrList(plisPrjNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of PrjVormaske)

            ' Nothing is rejected with an exception before the Try, so it reaches the caller
            ' instead of becoming message text.
            If plisPrjNrList Is Nothing Then Throw New ArgumentNullException("plisPrjNrList")

            prefstrErrMsg = ""
            Dim lisEntities As List(Of PrjVormaske)

            Try

                ' An empty list returns no rows and runs no query.
                If plisPrjNrList.Count = 0 Then
                    lisEntities = New List(Of PrjVormaske)
                Else
                    Dim strAddSQL1 As String = "where ("
                    Dim dicParams As New Dictionary(Of String, Object)
                    Dim i = 0
                    For Each Nr As String In plisPrjNrList
                        i = i + 1
                        ' Each number gets its own numbered parameter, starting at 1. Example:
                        ' {"A", "B"} builds where (PrjVor.[PrjNr] = @PrjNr1 or PrjVor.[PrjNr] =
                        ' @PrjNr2 or before trimming.
                        strAddSQL1 &= TableAlias & ".[PrjNr] = @PrjNr" & i.ToString & " or "
                        dicParams.Add("PrjNr" & i.ToString, Nr)
                    Next
                    ' Cuts the final " or " (four characters) and closes the bracket. A number
                    ' repeated in the input only repeats a condition, so each row still comes back
                    ' once per join match.
                    strAddSQL1 = strAddSQL1.Substring(0, strAddSQL1.Length - 4) & ")"
                    ' GetList reports query failures through prefstrErrMsg.
                    lisEntities = GetList(strAddSQL1, dicParams, prefstrErrMsg)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                ' Guarantees a non-Nothing list after an exception.
                lisEntities = New List(Of PrjVormaske)
            End Try

            Return lisEntities

        End Function

        ''' <summary>
        ''' Speichert einen neuen Eintrag
        ''' </summary>
        Public Sub Insert(pEntity As PrjVormaske, ByRef prefstrErrMsg As String)

            ' Writes a new Vormaske row and then updates or inserts the Vormaske2 row for the same
            ' project number. Finally it reads both row numbers back into the entity. The message
            ' is empty afterwards only if every step ran without an exception.
            prefstrErrMsg = ""

            Try
                ' Uses the cached insert built for the current filter.
                Dim strSQL As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                'RecordNr nicht ausgeben
                dicParams.Remove("RecordNr")

                ' The parameter set matches the placeholders, because both were filtered the same
                ' way and RecordNr was removed from both.
                DA.DBNonQuery(DBName, strSQL, dicParams)

                ' The Vormaske2 step runs only if the filter leaves some Vormaske2 key other than
                ' RecordNr2; with an empty filter this is true. Example: filter {"PrjNr",
                ' "HEMail"} passes, while filter {"PrjNr"} skips Vormaske2 entirely.
                If CreateParamsDictFromEntity2(pEntity).Keys.Any(Function(k) k <> "RecordNr2") Then
                    ' Counts Vormaske2 rows for the entity's PrjRepNr to choose between update and
                    ' insert.
                    strSQL = "select count(*) from " & DA.GetTableName(DBName, TableName2) & " where PrjNr2 = @PrjNr"
                    dicParams.Clear()
                    dicParams.Add("PrjNr", pEntity.PrjRepNr)
                    Dim intCount As Integer = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
                    ' A count above zero means a Vormaske2 row already exists for this project, so
                    ' it is updated rather than duplicated.
                    If intCount > 0 Then
                        strSQL = SQLUpdateString2
                        ' The where parameter is named PrjNr and carries PrjRepNr. It is separate
                        ' from the @PrjNr2 placeholder in the set list.
                        strSQL &= " where [PrjNr2] = @PrjNr"
                        dicParams = CreateParamsDictFromEntity2(pEntity)
                        ' The Vormaske2 dictionary has no PrjNr key, so this Add cannot collide
                        ' with an entity parameter.
                        dicParams.Add("PrjNr", pEntity.PrjRepNr)
                        'RecordNr nicht ausgeben
                        dicParams.Remove("RecordNr2")
                        DA.DBNonQuery(DBName, strSQL, dicParams)
                    Else
                        strSQL = SQLInsertString2
                        ' On this path PrjNr2 comes from the entity's PrjNr2 property. It must
                        ' equal PrjRepNr for the join and the read-back below to link the rows.
                        dicParams = CreateParamsDictFromEntity2(pEntity)
                        'RecordNr nicht ausgeben
                        dicParams.Remove("RecordNr2")
                        DA.DBNonQuery(DBName, strSQL, dicParams)
                    End If
                End If

                ' Reads the new row number back by project number, since the insert statement did
                ' not set RecordNr.
                strSQL = "select RecordNr from " & DA.GetTableName(DBName, TableName) & " where PrjNr = @PrjNr"
                dicParams.Clear()
                dicParams.Add("PrjNr", pEntity.PrjRepNr)
                ' Both read-backs use PrjRepNr as the key, so they return the rows just written
                ' when the project number identifies one row per table.
                pEntity.RecordNr = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
                ' Runs even when the Vormaske2 step was skipped. RecordNr2 then receives whatever
                ' DataAccess.CInt makes of the scalar result for this project number.
                strSQL = "select RecordNr2 from " & DA.GetTableName(DBName, TableName2) & " where PrjNr2 = @PrjNr"
                dicParams.Clear()
                dicParams.Add("PrjNr", pEntity.PrjRepNr)
                pEntity.RecordNr2 = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))

            Catch ex As Exception
                ' Any failure ends as message text, including one after the main insert succeeded.
                ' Statements that already ran in this method stay applied.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Daten aktualisieren
        ''' </summary>
        Public Sub Update(pEntity As PrjVormaske, ByRef prefstrErrMsg As String)

            ' Updates an existing Vormaske row by RecordNr, then updates or inserts its Vormaske2
            ' row. If no Vormaske row has that RecordNr, nothing is written and the message stays
            ' empty.
            prefstrErrMsg = ""

            Try
                ' This existence check by RecordNr decides whether anything at all is written.
                Dim strSQL As String = "select count(*) from " & DA.GetTableName(DBName, TableName) & " where RecordNr = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pEntity.RecordNr)
                Dim intCount As Integer = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
                If intCount > 0 Then
                    strSQL = SQLUpdateString
                    strSQL &= " where [RecordNr] = @RecordNr"
                    ' Built under the same filter as SQLUpdateString, so its keys match the
                    ' set-list placeholders.
                    Dim dicEntityParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                    dicEntityParams.Remove("RecordNr")
                    dicParams.Clear()
                    ' The entity parameters, minus RecordNr, are copied into the cleared
                    ' dictionary, and RecordNr is then added last with the entity's value. This
                    ' gives exactly one RecordNr entry whether or not the filter includes it,
                    ' which avoids a duplicate-key error from Add while still feeding the where
                    ' clause.
                    dicEntityParams.ToList.ForEach(Sub(kvp) dicParams.Add(kvp.Key, kvp.Value))
                    dicParams.Add("RecordNr", pEntity.RecordNr)
                    ' The set list comes from the filter; the where clause uses @RecordNr.
                    DA.DBNonQuery(DBName, strSQL, dicParams)

                    ' Same gate and update-or-insert as in Insert, keyed on PrjRepNr. A missing
                    ' Vormaske2 row is created here, so Update can also add the companion row.
                    If CreateParamsDictFromEntity2(pEntity).Keys.Any(Function(k) k <> "RecordNr2") Then
                        strSQL = "select count(*) from " & DA.GetTableName(DBName, TableName2) & " where PrjNr2 = @PrjNr"
                        dicParams.Clear()
                        dicParams.Add("PrjNr", pEntity.PrjRepNr)
                        intCount = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
                        If intCount > 0 Then
                            strSQL = SQLUpdateString2
                            strSQL &= " where [PrjNr2] = @PrjNr"
                            ' Rebuilt from the entity, because dicParams was cleared and reused
                            ' for the count query.
                            dicParams = CreateParamsDictFromEntity2(pEntity)
                            dicParams.Add("PrjNr", pEntity.PrjRepNr)
                            'RecordNr nicht ausgeben
                            dicParams.Remove("RecordNr2")
                            DA.DBNonQuery(DBName, strSQL, dicParams)
                        Else
                            ' Insert path for a project with no Vormaske2 row yet. PrjNr2 again
                            ' comes from the entity's PrjNr2 property.
                            strSQL = SQLInsertString2
                            dicParams = CreateParamsDictFromEntity2(pEntity)
                            'RecordNr nicht ausgeben
                            dicParams.Remove("RecordNr2")
                            DA.DBNonQuery(DBName, strSQL, dicParams)
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Errors become message text, and statements that already ran stay applied.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Sub

    End Class

End Namespace
