' Reads and writes rows of the Vormaske table in the Repara database as RepVormaske entities. A
' shared map pairs each key, used as parameter name, result alias and filter entry, with its table
' column. Three SQL strings (insert, select and update) are built from that map and cached per
' instance. When PropertiesFilter is non-empty they cover only the keys it holds, and any change
' to the filter makes them rebuild. Reads append a where clause to the cached select and turn each
' reader row into an entity through CreateEntityFromDataReader, while writes bind parameters from
' CreateParamsDictFromEntity. The query and write methods report failures through a ByRef error
' string instead of throwing, apart from the null check in GetListByRepNrList.
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Classes.AutoMapperHelper
Imports Common.VB.Data.Entities
Imports System.Collections.ObjectModel
Imports System.Text

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' One instance wraps one DataAccess and one PropertiesFilter. The cached statements belong to
    ''' the instance, so instances with different filters never share SQL, while the column map and
    ''' the database and table names are shared by all instances.
    ''' </summary>
    Public Class RepVormaskeRepository

#Region "Loaders"

#Region "Definitions"
        ''' <summary>
        ''' Filled on first read of DBColumnMapping and then reused by every instance. Keys name SQL
        ''' parameters, result aliases and filter entries; values are the table's column names. Key
        ''' and value differ only for Technischer_Leiter, whose column name holds a space.
        ''' </summary>
        Private Shared _DBColumnMapping As Generic.Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping() As Generic.Dictionary(Of String, String)
            Get
                ' Only the first access fills the map. A pair added here reaches every statement
                ' built afterwards, but it is read or written only if CreateEntityFromDataReader
                ' and CreateParamsDictFromEntity also handle its key.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Generic.Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("RepNr", "RepNr")
                        .Add("RepSuchbegriff", "RepSuchbegriff")
                        .Add("RepBezeichnung", "RepBezeichnung")
                        .Add("RepEDatum", "RepEDatum")
                        .Add("RepEName", "RepEName")
                        .Add("RepBDatum", "RepBDatum")
                        .Add("RepBName", "RepBName")
                        .Add("Status", "Status")
                        .Add("LieferungText", "LieferungText")
                        .Add("LieferungDatum", "LieferungDatum")
                        .Add("HNr", "HNr")
                        .Add("HAnrede", "HAnrede")
                        .Add("HName1", "HName1")
                        .Add("HName2", "HName2")
                        .Add("HName3", "HName3")
                        .Add("HName4", "HName4")
                        .Add("HStraße", "HStraße")
                        .Add("HPLZ", "HPLZ")
                        .Add("HOrt", "HOrt")
                        .Add("HTelefon", "HTelefon")
                        .Add("HFax", "HFax")
                        .Add("BNr", "BNr")
                        .Add("BAdresse", "BAdresse")
                        .Add("AuszuführendeArbeiten", "AuszuführendeArbeiten")
                        .Add("Bestellzeichen", "Bestellzeichen")
                        .Add("Material", "Material")
                        .Add("Zeit", "Zeit")
                        .Add("Bemerkung", "Bemerkung")
                        .Add("Fahrtpauschale", "Fahrtpauschale")
                        .Add("Anschreiben", "Anschreiben")
                        .Add("Schlußtext", "Schlußtext")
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
                        .Add("ZuAbschlag", "ZuAbschlag")
                        .Add("Sicherheitsleistung", "Sicherheitsleistung")
                        .Add("Preisbasis", "Preisbasis")
                        .Add("PosStart", "PosStart")
                        .Add("PosErhöhen", "PosErhöhen")
                        .Add("TitelStart", "TitelStart")
                        .Add("TitelErhöhen", "TitelErhöhen")
                        .Add("AutoNr", "AutoNr")
                        ' The column name contains a space, which is why the statement builders
                        ' wrap every column in square brackets. The key keeps the underscore so it
                        ' can serve as the @Technischer_Leiter parameter and as part of the result
                        ' alias.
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
                        .Add("Währung1", "Währung1")
                        .Add("Währung2", "Währung2")
                        .Add("AngebotAdresse", "AngebotAdresse")
                        .Add("RechnungsAdresse", "RechnungsAdresse")
                        .Add("Sachbearbeiter", "Sachbearbeiter")
                        .Add("LetztenPreisVerwenden", "LetztenPreisVerwenden")
                        .Add("Rundung", "Rundung")
                        .Add("DruckAufbewahrung", "DruckAufbewahrung")
                        .Add("Lohnanteil", "Lohnanteil")
                        .Add("Wiedervorlage", "Wiedervorlage")
                        .Add("Synchronisierung", "Synchronisierung")
                        .Add("IstSynchronisiert", "IstSynchronisiert")
                        .Add("AngebotMailadresse", "AngebotMailadresse")
                        .Add("AuftragsbestMailadresse", "AuftragsbestMailadresse")
                        .Add("RechnungMailadresse", "RechnungMailadresse")
                        .Add("GutschriftMailadresse", "GutschriftMailadresse")
                        .Add("ArbAufDruckDatum", "ArbAufDruckDatum")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Passed as the database argument of each DA call and, with TableName, to DA.GetTableName
        ''' to form the table reference used in every statement of this class.
        ''' </summary>
        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Repara"
            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Vormaske"
            End Get
        End Property

        ''' <summary>
        ''' Worked example: Left("Repara", 6) is "Repara" and Left("Vormaske", 6) is "Vormas",
        ''' giving "ReparaVormas". The select uses it both as the table alias and as the prefix of
        ''' each result alias, and CreateEntityFromDataReader searches by the same prefix, so
        ''' renaming DBName or TableName changes every alias at once.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                Return Left(DBName, 6) + Left(TableName, 6)
            End Get
        End Property
        ''' <summary>
        ''' Set once by the constructor through its backing field and used for all database access
        ''' of this instance.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess

        ''' <summary>
        ''' Empty means every mapped key takes part. Once it holds names, only those keys are
        ''' selected, inserted, updated and bound as parameters, and names absent from
        ''' DBColumnMapping are ignored by every builder.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property
        ''' <summary>
        ''' Each change raised by the collection empties the three cached statements, so the next
        ''' use rebuilds them from the current filter. Without this, a statement built for an
        ''' earlier filter would be run with parameters built for the current one.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub
        ''' <summary>
        ''' The filter collection is created with the instance, so it starts empty and all columns
        ''' are in play until a caller adds names.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            _DA = pDA

            ' Removing before adding keeps at most one subscription of this handler. On the
            ' freshly created collection the removal finds nothing to remove.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

        End Sub

        ''' <summary>
        ''' An empty value means the statement must be rebuilt. This is the initial state and also
        ''' what the filter handler resets it to.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString() As String
            Get
                ' Rebuilt only when empty, that is, on first use and after each filter change.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sbSQL As New Text.StringBuilder
                    Dim dicFiltered As New Generic.Dictionary(Of String, String)
                    For Each kvp As Generic.KeyValuePair(Of String, String) In DBColumnMapping
                        ' Short-circuit: with an empty filter the Contains test never runs and
                        ' every pair is kept; otherwise pairs whose key the filter lacks are
                        ' skipped.
                        If Not PropertiesFilter.Count = 0 AndAlso Not PropertiesFilter.Contains(kvp.Key) Then
                            Continue For
                        End If
                        dicFiltered.Add(kvp.Key, kvp.Value)
                    Next

                    ' RecordNr never appears in the insert, so no value is sent for it, and Insert
                    ' reads the stored number back afterwards. Example with filter {RepNr, HNr}:
                    ' "insert into <table> ([RepNr], [HNr]) values (@RepNr, @HNr)", where the
                    ' table text comes from DA.GetTableName.
                    dicFiltered.Remove("RecordNr")

                    ' Keys and Values of one dictionary enumerate in matching order, so the n-th
                    ' column lines up with the n-th parameter in the statement.
                    Dim DBColumnList As List(Of String) = dicFiltered.Values.ToList
                    Dim PropertyNamesList As List(Of String) = dicFiltered.Keys.ToList

                    sbSQL.Append("insert into " + DA.GetTableName(DBName, TableName))
                    ' Brackets let column names with spaces pass as identifiers. The parameters
                    ' use the keys, which contain no spaces.
                    sbSQL.Append(" ([" + String.Join("], [", DBColumnList) + "])")
                    sbSQL.Append(" values (@" + String.Join(", @", PropertyNamesList) + ")")

                    ' Kept until the filter changes, so repeated inserts skip the string building.
                    _SQLInsertString = sbSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Cached select without a where clause; GetList appends the caller's condition to it.
        ''' </summary>
        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString() As String
            Get
                ' Same lazy rebuild as the insert statement.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sbSQL As New Text.StringBuilder
                    Dim dicFiltered As New Generic.Dictionary(Of String, String)
                    For Each kvp As Generic.KeyValuePair(Of String, String) In DBColumnMapping
                        ' Same filter rule as the insert builder. Unlike insert and update,
                        ' RecordNr stays in the select whenever the filter lets it through, so
                        ' read entities carry their row key.
                        If Not PropertiesFilter.Count = 0 AndAlso Not PropertiesFilter.Contains(kvp.Key) Then
                            Continue For
                        End If
                        dicFiltered.Add(kvp.Key, kvp.Value)
                    Next

                    sbSQL.Append("select ")
                    For Each kvp As Generic.KeyValuePair(Of String, String) In dicFiltered
                        ' Each column is read through the table alias and renamed to alias plus
                        ' key, e.g. "ReparaVormas.[Technischer Leiter] as
                        ' [ReparaVormasTechnischer_Leiter]". That is the name
                        ' CreateEntityFromDataReader searches for.
                        sbSQL.Append(TableAlias + ".[" + kvp.Value + "] as [" + TableAlias + kvp.Key + "], ")
                    Next
                    ' Drops the ", " left after the last column before the from clause is
                    ' appended.
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    ' The table gets the alias here, which is why the where clauses built by the
                    ' Get methods qualify their columns with TableAlias.
                    sbSQL.Append(" from " + DA.GetTableName(DBName, TableName) + " as " + TableAlias)

                    _SQLSelectString = sbSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Cached update holding only the set list; Update appends the where clause on RecordNr
        ''' each time it runs.
        ''' </summary>
        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sbSQL As New Text.StringBuilder
                    Dim dicFiltered As New Generic.Dictionary(Of String, String)
                    For Each kvp As Generic.KeyValuePair(Of String, String) In DBColumnMapping
                        If Not PropertiesFilter.Count = 0 AndAlso Not PropertiesFilter.Contains(kvp.Key) Then
                            Continue For
                        End If
                        dicFiltered.Add(kvp.Key, kvp.Value)
                    Next

                    ' RecordNr is the row key and is never assigned; it appears only in the where
                    ' clause that Update adds.
                    dicFiltered.Remove("RecordNr")

                    sbSQL.Append("update " + DA.GetTableName(DBName, TableName) + " set ")
                    For Each kvp As Generic.KeyValuePair(Of String, String) In dicFiltered
                        ' Each pair becomes "[column]=@key", for example "[RepNr]=@RepNr", so the
                        ' bound names must equal the map keys.
                        sbSQL.Append("[" + kvp.Value + "]=@" + kvp.Key + ", ")
                    Next
                    ' Removes the ", " after the last assignment.
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    _SQLUpdateString = sbSQL.ToString
                End If
                Return _SQLUpdateString
            End Get

        End Property

#End Region

        ''' <summary>
        ''' Shared and dependent only on TableAlias, so it handles any reader whose column names
        ''' carry the ReparaVormas prefix. A column the reader lacks is skipped and leaves the
        ''' entity's default, which is what happens to keys left out by PropertiesFilter. Several
        ''' keys fill differently named properties: RepNr fills PrjRepNr, the other Rep-prefixed
        ''' keys fill properties without that prefix, LieferungText fills Lieferung, LieferungDatum
        ''' fills LieferDatum and HTelefon fills HTelefon1.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As RepVormaske
            ' Projects each index 0 to FieldCount-1 of a throwaway array to GetName(index). For a
            ' reader with 3 columns the array has 3 elements and the list holds the 3 names in
            ' ordinal order, so an IndexOf result is directly a reader ordinal.
            Dim lisColumnNames As List(Of String) = New Integer(pDataReader.FieldCount - 1) {}.Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim intIndex As Integer
            Dim entity As New RepVormaske
            With entity
                ' IndexOf needs an exact, case-sensitive match on the full alias, e.g.
                ' "ReparaVormasRecordNr". A result of -1 means the column was not selected, and
                ' the property is left alone.
                intIndex = lisColumnNames.IndexOf(TableAlias + "RecordNr")
                If intIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepNr")
                ' The alias is formed from the map key, not from the property name, which differs
                ' here and for several fields below.
                If intIndex >= 0 Then .PrjRepNr = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepSuchbegriff")
                If intIndex >= 0 Then .Suchbegriff = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepBezeichnung")
                If intIndex >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepEDatum")
                If intIndex >= 0 Then .EDatum = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepEName")
                If intIndex >= 0 Then .EName = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepBDatum")
                If intIndex >= 0 Then .BDatum = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RepBName")
                If intIndex >= 0 Then .BName = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Status")
                If intIndex >= 0 Then .Status = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "LieferungText")
                If intIndex >= 0 Then .Lieferung = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "LieferungDatum")
                If intIndex >= 0 Then .LieferDatum = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HNr")
                If intIndex >= 0 Then .HNr = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HAnrede")
                If intIndex >= 0 Then .HAnrede = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HName1")
                If intIndex >= 0 Then .HName1 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HName2")
                If intIndex >= 0 Then .HName2 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HName3")
                If intIndex >= 0 Then .HName3 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HName4")
                If intIndex >= 0 Then .HName4 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HStraße")
                If intIndex >= 0 Then .HStraße = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HPLZ")
                If intIndex >= 0 Then .HPLZ = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HOrt")
                If intIndex >= 0 Then .HOrt = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HTelefon")
                If intIndex >= 0 Then .HTelefon1 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "HFax")
                If intIndex >= 0 Then .HFax = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "BNr")
                If intIndex >= 0 Then .BNr = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "BAdresse")
                If intIndex >= 0 Then .BAdresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AuszuführendeArbeiten")
                If intIndex >= 0 Then .AuszuführendeArbeiten = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Bestellzeichen")
                If intIndex >= 0 Then .Bestellzeichen = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Material")
                If intIndex >= 0 Then .Material = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Zeit")
                If intIndex >= 0 Then .Zeit = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Bemerkung")
                If intIndex >= 0 Then .Bemerkung = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Fahrtpauschale")
                ' The converter follows the entity property's type, so changing a property's type
                ' means changing its DataAccess conversion here as well.
                If intIndex >= 0 Then .Fahrtpauschale = DataAccess.CBool(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Anschreiben")
                If intIndex >= 0 Then .Anschreiben = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Schlußtext")
                If intIndex >= 0 Then .Schlußtext = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "MWSt")
                If intIndex >= 0 Then .MWSt = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Werbezeilen1")
                If intIndex >= 0 Then .Werbezeilen1 = DataAccess.CBool(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Werbezeilen2")
                If intIndex >= 0 Then .Werbezeilen2 = DataAccess.CBool(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Endwert")
                If intIndex >= 0 Then .Endwert = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RechnungsNr")
                If intIndex >= 0 Then .RechnungsNr = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RechnungsDatum")
                If intIndex >= 0 Then .RechnungsDatum = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "GutschriftNr")
                If intIndex >= 0 Then .GutschriftNr = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "ZBedSkontoZeit")
                If intIndex >= 0 Then .ZBedSkontoZeit = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "ZBedSkonto")
                If intIndex >= 0 Then .ZBedSkonto = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "ZBedFrist")
                If intIndex >= 0 Then .ZBedFrist = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "ZBedText")
                If intIndex >= 0 Then .ZBedText = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "LBed")
                If intIndex >= 0 Then .LBed = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "ZuAbschlag")
                If intIndex >= 0 Then .ZuAbschlag = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Sicherheitsleistung")
                If intIndex >= 0 Then .Sicherheitsleistung = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Preisbasis")
                If intIndex >= 0 Then .Preisbasis = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "PosStart")
                If intIndex >= 0 Then .PosStart = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "PosErhöhen")
                If intIndex >= 0 Then .PosErhöhen = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "TitelStart")
                If intIndex >= 0 Then .TitelStart = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "TitelErhöhen")
                If intIndex >= 0 Then .TitelErhöhen = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AutoNr")
                If intIndex >= 0 Then .AutoNr = DataAccess.CBool(pDataReader(intIndex))
                ' The alias uses the underscore key because the select renamed the spaced column
                ' to that key.
                intIndex = lisColumnNames.IndexOf(TableAlias + "Technischer_Leiter")
                If intIndex >= 0 Then .Technischer_Leiter = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Projektart")
                If intIndex >= 0 Then .Projektart = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Auftragseingang")
                If intIndex >= 0 Then .Auftragseingang = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AusführungGeplantVon")
                If intIndex >= 0 Then .AusführungGeplantVon = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AusführungGeplantBis")
                If intIndex >= 0 Then .AusführungGeplantBis = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AbnahmeAm")
                If intIndex >= 0 Then .AbnahmeAm = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AusführungIstVon")
                If intIndex >= 0 Then .AusführungIstVon = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AusführungIstBis")
                If intIndex >= 0 Then .AusführungIstBis = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Volumen")
                If intIndex >= 0 Then .Volumen = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Angebotsabgabe")
                If intIndex >= 0 Then .Angebotsabgabe = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Zuschlagsfrist")
                If intIndex >= 0 Then .Zuschlagsfrist = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Wetterabhängig")
                If intIndex >= 0 Then .Wetterabhängig = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Währung1")
                If intIndex >= 0 Then .Währung1 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Währung2")
                If intIndex >= 0 Then .Währung2 = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AngebotAdresse")
                If intIndex >= 0 Then .AngebotAdresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RechnungsAdresse")
                If intIndex >= 0 Then .RechnungsAdresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Sachbearbeiter")
                If intIndex >= 0 Then .Sachbearbeiter = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "LetztenPreisVerwenden")
                If intIndex >= 0 Then .LetztenPreisVerwenden = DataAccess.CBool(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Rundung")
                If intIndex >= 0 Then .Rundung = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "DruckAufbewahrung")
                If intIndex >= 0 Then .DruckAufbewahrung = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Lohnanteil")
                If intIndex >= 0 Then .Lohnanteil = DataAccess.CDbl(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Wiedervorlage")
                If intIndex >= 0 Then .Wiedervorlage = DataAccess.CDate(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "Synchronisierung")
                If intIndex >= 0 Then .Synchronisierung = DataAccess.CBool(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "IstSynchronisiert")
                If intIndex >= 0 Then .IstSynchronisiert = DataAccess.CBool(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AngebotMailadresse")
                If intIndex >= 0 Then .AngebotMailadresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "AuftragsbestMailadresse")
                If intIndex >= 0 Then .AuftragsbestMailadresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "RechnungMailadresse")
                If intIndex >= 0 Then .RechnungMailadresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "GutschriftMailadresse")
                If intIndex >= 0 Then .GutschriftMailadresse = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lisColumnNames.IndexOf(TableAlias + "ArbAufDruckDatum")
                If intIndex >= 0 Then .ArbAufDruckDatum = DataAccess.CDate(pDataReader(intIndex))
            End With
            ' A new entity is returned on every call, even when none of the expected columns was
            ' found; all its properties then keep their defaults.
            Return entity
        End Function

        ''' <summary>
        ''' Keys match the @ names in the cached statements, and only keys that pass the filter are
        ''' added, mirroring the builders. RecordNr follows the same rule; both callers remove it,
        ''' and Update then adds it back for its where clause.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As RepVormaske) As Generic.Dictionary(Of String, Object)
            Dim dicParams As New Generic.Dictionary(Of String, Object)
            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                ' Values come from the entity under the same renames used when reading, so here
                ' PrjRepNr supplies @RepNr.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepNr") Then .Add("RepNr", pEntity.PrjRepNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepSuchbegriff") Then .Add("RepSuchbegriff", pEntity.Suchbegriff)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepBezeichnung") Then .Add("RepBezeichnung", pEntity.Bezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepEDatum") Then .Add("RepEDatum", pEntity.EDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepEName") Then .Add("RepEName", pEntity.EName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepBDatum") Then .Add("RepBDatum", pEntity.BDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepBName") Then .Add("RepBName", pEntity.BName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Status") Then .Add("Status", pEntity.Status)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferungText") Then .Add("LieferungText", pEntity.Lieferung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferungDatum") Then .Add("LieferungDatum", pEntity.LieferDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HNr") Then .Add("HNr", pEntity.HNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HAnrede") Then .Add("HAnrede", pEntity.HAnrede)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName1") Then .Add("HName1", pEntity.HName1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName2") Then .Add("HName2", pEntity.HName2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName3") Then .Add("HName3", pEntity.HName3)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HName4") Then .Add("HName4", pEntity.HName4)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HStraße") Then .Add("HStraße", pEntity.HStraße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HPLZ") Then .Add("HPLZ", pEntity.HPLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HOrt") Then .Add("HOrt", pEntity.HOrt)
                ' HTelefon1 supplies the @HTelefon parameter, matching the read side.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HTelefon") Then .Add("HTelefon", pEntity.HTelefon1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HFax") Then .Add("HFax", pEntity.HFax)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BNr") Then .Add("BNr", pEntity.BNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BAdresse") Then .Add("BAdresse", pEntity.BAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuszuführendeArbeiten") Then .Add("AuszuführendeArbeiten", pEntity.AuszuführendeArbeiten)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bestellzeichen") Then .Add("Bestellzeichen", pEntity.Bestellzeichen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Material") Then .Add("Material", pEntity.Material)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Zeit") Then .Add("Zeit", pEntity.Zeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fahrtpauschale") Then .Add("Fahrtpauschale", pEntity.Fahrtpauschale)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Anschreiben") Then .Add("Anschreiben", pEntity.Anschreiben)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Schlußtext") Then .Add("Schlußtext", pEntity.Schlußtext)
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
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlag") Then .Add("ZuAbschlag", pEntity.ZuAbschlag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Sicherheitsleistung") Then .Add("Sicherheitsleistung", pEntity.Sicherheitsleistung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preisbasis") Then .Add("Preisbasis", pEntity.Preisbasis)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosStart") Then .Add("PosStart", pEntity.PosStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosErhöhen") Then .Add("PosErhöhen", pEntity.PosErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TitelStart") Then .Add("TitelStart", pEntity.TitelStart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TitelErhöhen") Then .Add("TitelErhöhen", pEntity.TitelErhöhen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AutoNr") Then .Add("AutoNr", pEntity.AutoNr)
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
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Währung1") Then .Add("Währung1", pEntity.Währung1)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Währung2") Then .Add("Währung2", pEntity.Währung2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngebotAdresse") Then .Add("AngebotAdresse", pEntity.AngebotAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsAdresse") Then .Add("RechnungsAdresse", pEntity.RechnungsAdresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Sachbearbeiter") Then .Add("Sachbearbeiter", pEntity.Sachbearbeiter)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LetztenPreisVerwenden") Then .Add("LetztenPreisVerwenden", pEntity.LetztenPreisVerwenden)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rundung") Then .Add("Rundung", pEntity.Rundung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DruckAufbewahrung") Then .Add("DruckAufbewahrung", pEntity.DruckAufbewahrung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnanteil") Then .Add("Lohnanteil", pEntity.Lohnanteil)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Wiedervorlage") Then .Add("Wiedervorlage", pEntity.Wiedervorlage)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Synchronisierung") Then .Add("Synchronisierung", pEntity.Synchronisierung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstSynchronisiert") Then .Add("IstSynchronisiert", pEntity.IstSynchronisiert)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngebotMailadresse") Then .Add("AngebotMailadresse", pEntity.AngebotMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuftragsbestMailadresse") Then .Add("AuftragsbestMailadresse", pEntity.AuftragsbestMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungMailadresse") Then .Add("RechnungMailadresse", pEntity.RechnungMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GutschriftMailadresse") Then .Add("GutschriftMailadresse", pEntity.GutschriftMailadresse)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbAufDruckDatum") Then .Add("ArbAufDruckDatum", pEntity.ArbAufDruckDatum)
            End With
            Return dicParams
        End Function

#End Region

#Region "Methods"

        ''' <summary>
        ''' Removes one row and, inside one transaction scope, the synchronisation entries that
        ''' refer to it.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "select RepNr from " + DA.GetTableName(DBName, TableName) + " where RecordNr = @RecordNr"
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                ' The RepNr is read first, outside the scope and before the row is gone, because
                ' the synchronisation entries are found by it, not by RecordNr.
                Dim strRepNr As String = DataAccess.CStr(DA.DBScalar(DBName, strSQL, dicParams))
                Using scope As ITransactionScope = TransactionScopeFactory.CreateScope()
                    Dim repSynchro As New XEvdaVelGlobalSynchroRepository(DA)
                    ' The reference key is the enum member name, a space and the RepNr, e.g.
                    ' "Reparatur 4711" for RepNr "4711". It is combined with the firm number that
                    ' DA reports for this database.
                    repSynchro.DeleteByBezugAufFirmenNr(EnumBezug.Reparatur.ToString() + " " + strRepNr, DA.GetFirmenNrFromView(DBName), prefstrErrMsg)
                    ' A reported error ends the method before the row delete and before
                    ' scope.Complete, and the text stays in prefstrErrMsg for the caller.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Return
                    End If
                    ' The parameter dictionary is reused: it is cleared and refilled with the same
                    ' RecordNr.
                    strSQL = "delete from " + DA.GetTableName(DBName, TableName) + " where [RecordNr] = @RecordNr"
                    dicParams.Clear()
                    dicParams.Add("RecordNr", pintRecordNr)
                    DA.DBNonQuery(DBName, strSQL, dicParams)
                    ' Reached only when the synchronisation delete reported no error and the row
                    ' delete did not throw.
                    scope.Complete()
                End Using
            Catch ex As Exception
                ' Any exception, including one from the RepNr lookup before the scope, becomes the
                ' error text; nothing is rethrown.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing both when no row has that number and when an error occurred, so callers
        ''' tell the two apart by prefstrErrMsg.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As RepVormaske
            Dim entity As RepVormaske = Nothing
            prefstrErrMsg = ""
            Try
                ' Qualified with TableAlias because the select names the table by that alias.
                Dim strWhere As String = "where " + TableAlias + ".[RecordNr] = @RecordNr"
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                ' GetList catches its own errors, fills prefstrErrMsg and returns an empty list,
                ' so the Count check still works after a failure.
                Dim lisResult As List(Of RepVormaske) = GetList(strWhere, dicParams, prefstrErrMsg)
                If lisResult.Count > 0 Then
                    entity = lisResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entity
        End Function

        ''' <summary>
        ''' A non-empty number finds rows with exactly that RepNr, while Nothing or an empty string
        ''' also matches rows whose RepNr is NULL. No order is requested, so when several rows
        ''' match, the first one the reader delivers is returned.
        ''' </summary>
        Public Function GetByRepNr(pstrRepNr As String, ByRef prefstrErrMsg As String) As RepVormaske
            Dim entity As RepVormaske = Nothing
            prefstrErrMsg = ""
            Try
                ' Example for pstrRepNr = "": "where (ReparaVormas.[RepNr] = @RepNr or
                ' ReparaVormas.[RepNr] is null)". For "4711", only the equality inside the
                ' parentheses remains.
                Dim strWhere As String = "where (" + TableAlias + ".[RepNr] = @RepNr" + If(String.IsNullOrEmpty(pstrRepNr), " or " + TableAlias + ".[RepNr] is null)", ")")
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                dicParams.Add("RepNr", pstrRepNr)
                Dim lisResult As List(Of RepVormaske) = GetList(strWhere, dicParams, prefstrErrMsg)
                If lisResult.Count > 0 Then
                    entity = lisResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entity
        End Function

        ''' <summary>
        ''' Every read takes this path: the cached select plus the caller's clause, run through
        ''' DA.DBSelect with CreateEntityFromDataReader as the row factory. OfType keeps only
        ''' RepVormaske items from what DBSelect returns. On an exception the list stays empty and
        ''' the message goes to prefstrErrMsg.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Generic.Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            Dim lisResult As New List(Of RepVormaske)
            prefstrErrMsg = ""
            Try
                ' One space separates the from clause from the added SQL. With an empty pstrAddSQL
                ' the statement just ends in a space and reads the whole table.
                Dim strSQL As String = SQLSelectString + " " + pstrAddSQL
                lisResult = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of RepVormaske).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lisResult
        End Function

        ''' <summary>
        ''' Passes no condition and no parameters, so every row is returned, each limited to the
        ''' columns PropertiesFilter allows.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            Dim lisResult As List(Of RepVormaske) = GetList("", Nothing, prefstrErrMsg)
            Return lisResult
        End Function

        ''' <summary>
        ''' Applies GetByRepNr's NULL rule to HNr: an empty or missing HNr also returns rows whose
        ''' HNr is NULL. All matching rows are returned, not just the first.
        ''' </summary>
        Public Function GetListByHNr(pstrHNr As String, ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            prefstrErrMsg = ""
            Dim lisResult As List(Of RepVormaske)
            Try
                Dim strWhere As String = "where (" + TableAlias + ".[HNr] = @HNr" + If(String.IsNullOrEmpty(pstrHNr), " or " + TableAlias + ".[HNr] is null)", ")")
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                dicParams.Add("HNr", pstrHNr)
                lisResult = GetList(strWhere, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                ' A failure still yields an empty list, never Nothing.
                lisResult = New List(Of RepVormaske)
            End Try
            Return lisResult
        End Function

        Public Function GetListByRepNrList(plisRepNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of RepVormaske)
            ' Checked before the Try, so this ArgumentNullException reaches the caller instead of
            ' becoming error text.
            If plisRepNrList Is Nothing Then
                Throw New ArgumentNullException("plisRepNrList")
            End If
            prefstrErrMsg = ""
            Dim lisResult As List(Of RepVormaske)
            Try
                ' An empty list returns an empty result without touching the database; it also
                ' ensures the trimming below always has a condition to cut.
                If plisRepNrList.Count = 0 Then
                    Return New List(Of RepVormaske)
                End If
                Dim strWhere As String = "where ("
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                Dim intCounter As Integer = 0
                ' Each number gets its own numbered parameter, and the counter is raised before
                ' use, so numbering starts at 1. Example for {"A", "B"}: "where
                ' (ReparaVormas.[RepNr] = @RepNr1 or ReparaVormas.[RepNr] = @RepNr2 or " with
                ' RepNr1="A" and RepNr2="B".
                For Each strRepNr As String In plisRepNrList
                    intCounter += 1
                    strWhere = strWhere + TableAlias + ".[RepNr] = @RepNr" + intCounter.ToString + " or "
                    dicParams.Add("RepNr" + intCounter.ToString, strRepNr)
                Next
                ' Cuts the four characters of the final " or " and closes the parenthesis, giving
                ' "... = @RepNr2)" in the example above.
                strWhere = strWhere.Substring(0, strWhere.Length - 4) + ")"
                lisResult = GetList(strWhere, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                lisResult = New List(Of RepVormaske)
            End Try
            Return lisResult
        End Function

        ''' <summary>
        ''' Writes a new row from the entity, then stores that row's number in pEntity.RecordNr.
        ''' </summary>
        Public Sub Insert(pEntity As RepVormaske, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLInsertString
                Dim dicParams As Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is not in the insert statement, so its parameter is removed to keep the
                ' bound names equal to the statement's names.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)
                ' The number is read back by RepNr, so the value assigned comes from a row whose
                ' RepNr equals pEntity.PrjRepNr.
                strSQL = "select RecordNr from " + DA.GetTableName(DBName, TableName) + " where RepNr=@RepNr"
                dicParams.Clear()
                dicParams.Add("RepNr", pEntity.PrjRepNr)
                pEntity.RecordNr = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites the filtered columns of the row identified by pEntity.RecordNr; columns
        ''' outside PropertiesFilter keep their stored values.
        ''' </summary>
        Public Sub Update(pEntity As RepVormaske, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                ' The where clause is appended to a local copy, so the cached set list stays
                ' unchanged for later calls.
                strSQL += " where [RecordNr] = @RecordNr"
                Dim dicEntityParams As Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The filter may have kept RecordNr out of the dictionary, and Remove on a missing
                ' key simply returns False. Removing it here and adding it below binds @RecordNr
                ' exactly once, whatever the filter holds.
                dicEntityParams.Remove("RecordNr")
                Dim dicParams As New Generic.Dictionary(Of String, Object)
                ' Entity values are copied into a fresh dictionary first, and RecordNr is added
                ' last from the entity itself.
                dicEntityParams.ToList.ForEach(Sub(kvp) dicParams.Add(kvp.Key, kvp.Value))
                dicParams.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

#End Region

    End Class
End Namespace
