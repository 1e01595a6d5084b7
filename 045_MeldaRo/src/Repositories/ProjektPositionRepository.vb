' Maps rows of one position table to ProjektPosition entities and back, with lookup by project
' number, key and variant, a full list, insert, update and delete. A shared name-to-column mapping
' drives three SQL strings (select, insert and update). Each instance builds these lazily from the
' mapping and its PropertiesFilter, caches them, and discards them whenever the filter changes.
' Reads go through the private GetList, which appends a where or order clause to the cached select
' and hands CreateEntityFromDataReader to DA.DBSelect as the per-row callback. Writes turn an
' entity into named parameters through CreateParamsDictFromEntity. Every public data operation
' first resets its ByRef error text and reports exceptions through it rather than throwing.
Imports System.Text
Imports System.Collections.ObjectModel
Imports Common.Classes
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
''' <summary>
''' Reads and writes positions in the table TableName of database DBName. All statements are
''' parameterised, and table names come from DA.GetTableName.
''' </summary>
Public Class ProjektPositionRepository
    Implements IProjektPositionRepository

#Region "Member"
    ''' <summary>
    ''' Set once in the constructor and never reassigned. Every database call reaches its DataAccess
    ''' through DBConn and DA, so this connection, the filter and the cached SQL are the only state
    ''' an instance holds.
    ''' </summary>
    Private _DBConn As WDDBConnection

#End Region

#Region "Deklarationen"
    ''' <summary>
    ''' Nothing until DBColumnMapping is first read.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
#End Region

#Region "Properties"
    ''' <summary>
    ''' Nothing when there is no connection. Every operation then fails inside its Try and reports
    ''' through prefstrErrMsg instead of throwing.
    ''' </summary>
    Private ReadOnly Property DA As DataAccess
        Get
            If Not IsNothing(DBConn) Then
                Return DBConn.DataAccess
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Built on first access and shared by all instances. Key is the entity property and parameter
    ''' name, value is the database column; here both are the same for every entry. A new column has
    ''' to be added here, in CreateEntityFromDataReader and in CreateParamsDictFromEntity.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' Lazy initialisation: the first read from any instance creates and fills the
            ' dictionary, and every later read, from any instance, returns that same object.
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                ' Datenbank-Feld -> Entity-Property
                With _DBColumnMapping
                    ' Each key is also the SQL parameter name, such as @Arbeitsminuten, and,
                    ' prefixed with TableAlias, the column alias in the select, so a key must be
                    ' valid in both places. Adding a key twice would make Add throw on first
                    ' access.
                    .Add("Arbeitsminuten", "Arbeitsminuten")
                    .Add("BereichBis", "BereichBis")
                    .Add("BereichVon", "BereichVon")
                    .Add("Bezeichnung", "Bezeichnung")
                    .Add("BildDruck", "BildDruck")
                    .Add("BildPfad", "BildPfad")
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
                    ' LfdNr is the sort column used by GetListByPrjNr.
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
                    ' PrjNr, Schluessel and Variante together form the match key of Delete, Update
                    ' and GetByPrjNrSchluesselVariante.
                    .Add("PrjNr", "PrjNr")
                    .Add("Projspez", "Projspez")
                    .Add("Rabatt", "Rabatt")
                    ' RecordNr is mapped so that the select returns it, but the insert and update
                    ' builders remove it again from their own copies.
                    .Add("RecordNr", "RecordNr")
                    ' On insert, Schluessel is written with a newly generated value whatever the
                    ' entity held. On update it is one of the three match columns.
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
                    ' Delete, Update and GetByPrjNrSchluesselVariante let a Variante of 0 also
                    ' match rows where the column is null. GetListByPrjNr compares it by plain
                    ' equality.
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
                End With
            End If
            ' Returns the shared dictionary object itself, so the SQL builders of every instance
            ' iterate the same entries.
            Return _DBColumnMapping
        End Get
    End Property

    ''' <summary>
    ''' Plain accessor for _DBConn; DA reads the connection through it.
    ''' </summary>
    Private ReadOnly Property DBConn As WDDBConnection
        Get
            Return _DBConn
        End Get
    End Property

    ''' <summary>
    ''' DBName is passed to GetTableName and to every DBSelect and DBNonQuery call, and its first
    ''' six characters form the left half of TableAlias. Changing it changes the alias and so every
    ''' column alias the reader looks up.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            Return "Projek"
        End Get
    End Property

    ''' <summary>
    ''' The collection itself cannot be replaced, only changed, so CollectionChanged sees every
    ''' change to the filter. The filter limits which columns are selected, inserted and updated.
    ''' Columns left out are not written by Update and take their database defaults on Insert.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)

    ''' <summary>
    ''' Per-instance cache of the insert statement, so two repositories with different filters keep
    ''' different statements.
    ''' </summary>
    Private _SQLInsertString As String = ""

    Private ReadOnly Property SQLInsertString As String
        Get
            ' The SQL is built once per instance and cached. The empty string means "not built
            ' yet", and Evt_PropertiesFilter_CollectionChanged resets it to that whenever the
            ' filter changes.
            If String.IsNullOrEmpty(_SQLInsertString) Then
                ' nur wenn es noch nicht existiert
                Dim mySBInsert As New StringBuilder
                ' Collects the filtered subset of the mapping so RecordNr can be removed without
                ' touching the shared dictionary.
                Dim myDBCols As New Dictionary(Of String, String)
                ' Auswahl nach Properties vornehmen
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    ' An empty filter means all mapped columns. Otherwise only keys listed in the
                    ' filter are used, compared by exact, case-sensitive string match.
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        ' Property ist erwünscht
                        myDBCols.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' immer ausschließen (weil identity)
                myDBCols.Remove("RecordNr")
                ' Keys and Values of the same dictionary enumerate in the same order, so each
                ' bracketed column lines up with its parameter.
                Dim myDBValues = myDBCols.Values.ToList
                ' Both lists are taken after RecordNr was removed, so neither the column list nor
                ' the values list mentions it.
                Dim myDBKeys = myDBCols.Keys.ToList

                ' SQL-String erstellen
                mySBInsert.Append("insert into " & DA.GetTableName(DBName, TableName))
                ' Column names come from the mapping values and parameter names from the mapping
                ' keys. CreateParamsDictFromEntity must therefore use the keys as its dictionary
                ' names.
                mySBInsert.Append(" ([" & String.Join("], [", myDBValues) & "])")
                ' Example: with PropertiesFilter holding PrjNr and Text, the statement gets a
                ' column list of [PrjNr] and [Text] and a values list of @PrjNr and @Text. With an
                ' empty filter, every mapped column except RecordNr appears.
                mySBInsert.Append(" values (@" & String.Join(", @", myDBKeys) & ")")
                ' Stored so later Insert calls on this instance skip the rebuild until the filter
                ' changes again.
                _SQLInsertString = mySBInsert.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    Private _SQLSelectString As String = ""

    Private ReadOnly Property SQLSelectString As String
        Get
            ' Unlike insert and update, the select keeps RecordNr, so read entities carry their
            ' identity value.
            If String.IsNullOrEmpty(_SQLSelectString) Then
                ' nur wenn es noch nicht existiert
                Dim mySBSelect As New StringBuilder
                ' Same filter rule as the insert builder, but nothing is removed afterwards.
                Dim myDBCols As New Dictionary(Of String, String)
                ' Auswahl nach Properties vornehmen
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        ' Property ist erwünscht
                        myDBCols.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' SQL-String erstellen
                mySBSelect.Append("select ")
                ' Example: with PropertiesFilter holding RecordNr and Text, the text becomes
                ' select ProjekPositi.[RecordNr] as [ProjekPositiRecordNr], ProjekPositi.[Text] as
                ' [ProjekPositiText], followed by the from clause.
                For Each kvp As KeyValuePair(Of String, String) In myDBCols
                    ' Each column is aliased as TableAlias plus the mapping key, for example
                    ' ProjekPositi.[Arbeitsminuten] as [ProjekPositiArbeitsminuten]. This keeps
                    ' names distinct when the select is combined with other tables.
                    mySBSelect.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                Next
                ' This strips the trailing ", " of the last column. It assumes at least one column
                ' was appended, so PropertiesFilter must name at least one key of DBColumnMapping.
                mySBSelect.Remove(mySBSelect.Length - 2, 2) ' wegen dem letzten Komma
                ' The from clause ends the cached text. GetList adds a space and its own where or
                ' order clause after it, and those clauses qualify columns with the same
                ' TableAlias.
                mySBSelect.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = mySBSelect.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    Private _SQLUpdateString As String = ""

    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                ' nur wenn es noch nicht existiert
                Dim mySBUpdate As New StringBuilder
                ' Same filtering as the insert builder, so the set list covers exactly the columns
                ' for which CreateParamsDictFromEntity supplies a parameter, minus RecordNr.
                Dim myDBCols As New Dictionary(Of String, String)
                ' Auswahl nach Properties vornehmen
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        ' Property ist erwünscht
                        myDBCols.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' immer ausschließen (weil identity)
                myDBCols.Remove("RecordNr")
                ' SQL-String erstellen
                mySBUpdate.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                ' Iterates the filtered dictionary after RecordNr was removed, so the identity
                ' column is never assigned.
                For Each kvp As KeyValuePair(Of String, String) In myDBCols
                    ' Each pair gives a set clause such as [Text]=@Text, with the column from the
                    ' mapping value and the parameter from the key.
                    mySBUpdate.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                ' This strips the trailing ", " of the last set clause and assumes at least one
                ' column other than RecordNr passed the filter. Update appends the where clause
                ' afterwards.
                mySBUpdate.Remove(mySBUpdate.Length - 2, 2) ' wegen dem letzten Komma
                ' Cached without a where clause so that Update can append one built from each
                ' entity's own key values on every call.
                _SQLUpdateString = mySBUpdate.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Friend Shared so that CreateEntityFromDataReader, itself Shared, can use it without an
    ''' instance.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' The alias is the first six characters of DBName and of TableName: "Projek" &
            ' "Positi" gives "ProjekPositi". CreateEntityFromDataReader finds columns by this same
            ' prefix, so the select string and the reader must keep using TableAlias.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    ''' <summary>
    ''' Only the first six characters, Positi, enter TableAlias. The full name goes through
    ''' DA.GetTableName to form the name written into the SQL.
    ''' </summary>
    Public Shared ReadOnly Property TableName As String
        Get
            Return "Position2"
        End Get
    End Property

#End Region

#Region "Eventhandler"
    ''' <summary>
    ''' Any change to PropertiesFilter clears all three cached SQL strings, so the next access
    ''' rebuilds them with the new column set. Without this, the old column list would stay in use.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        ' The empty string is the marker the three getters test, so clearing is enough. The
        ' statements are rebuilt on their next read rather than here, so a series of filter
        ' changes costs no rebuilds in between.
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

#End Region

#Region "Constructor"
    ''' <summary>
    ''' PropertiesFilter is created by its property initializer before this body runs, so the
    ''' handler can be attached here. On a fresh instance the RemoveHandler finds nothing to remove.
    ''' </summary>
    Public Sub New(pWDDBConnection As WDDBConnection)
        ' Parameter übernehmen
        _DBConn = pWDDBConnection
        ' Eigene Ereignisse verknüpfen
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        ' RemoveHandler before AddHandler makes sure the handler is attached exactly once.
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

#End Region

#Region "Methoden"
    ''' <summary>
    ''' Only columns present in the reader are copied, matched by TableAlias plus property name with
    ''' case-sensitive IndexOf. Columns left out by PropertiesFilter keep the default value of a new
    ''' ProjektPosition. Shared so it can be passed as the row callback to DA.DBSelect.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ProjektPosition
        ' Ermitteln, welche Felder vorhanden sind
        Dim myFieldNames As List(Of String) = (From i In Enumerable.Range(0, pDataReader.FieldCount)
                                               Select pDataReader.GetName(i)).ToList
        ' Field names are gathered again on every call, one call per row. A negative IndexOf means
        ' the select did not include that column, for example because PropertiesFilter left it
        ' out.
        Dim myResult As New ProjektPosition
        With myResult
            ' myIdx is reused for every lookup and overwritten before each test.
            Dim myIdx As Integer
            ' Schreibgeschützte Properties
            ' Schreib-/Lesbare Properties
            myIdx = myFieldNames.IndexOf(TableAlias & "Arbeitsminuten")
            ' The DataAccess.CDbl, CInt, CStr, CBool and CDate helpers convert the raw reader
            ' value, and each property uses the helper that matches its type.
            If myIdx >= 0 Then .Arbeitsminuten = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "BereichBis")
            If myIdx >= 0 Then .BereichBis = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "BereichVon")
            If myIdx >= 0 Then .BereichVon = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Bezeichnung")
            If myIdx >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "BildDruck")
            If myIdx >= 0 Then .BildDruck = DataAccess.CBool(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "BildPfad")
            If myIdx >= 0 Then .BildPfad = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "BildPfadAufmaßBer")
            If myIdx >= 0 Then .BildPfadAufmaßBer = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "EHPreis")
            If myIdx >= 0 Then .EHPreis = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Festpreis")
            If myIdx >= 0 Then .Festpreis = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "FremdKosten")
            If myIdx >= 0 Then .FremdKosten = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "FremdGemeinkostenSatz")
            If myIdx >= 0 Then .FremdGemeinkostenSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "FremdGewinnSatz")
            If myIdx >= 0 Then .FremdGewinnSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Fremdgruppe")
            If myIdx >= 0 Then .Fremdgruppe = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "GewinnVerrechnungstyp")
            If myIdx >= 0 Then .GewinnVerrechnungstyp = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "HauptpositionsArt")
            If myIdx >= 0 Then .HauptpositionsArt = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Herkunft")
            If myIdx >= 0 Then .Herkunft = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "IstMenge")
            If myIdx >= 0 Then .IstMenge = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "IstMengenText")
            If myIdx >= 0 Then .IstMengenText = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "LfdNr")
            If myIdx >= 0 Then .LfdNr = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "LohnBezahlt")
            If myIdx >= 0 Then .LohnBezahlt = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "LohnGemeinkostenSatz")
            If myIdx >= 0 Then .LohnGemeinkostenSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "LohnGewinnSatz")
            If myIdx >= 0 Then .LohnGewinnSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Lohngruppe")
            If myIdx >= 0 Then .Lohngruppe = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Lohnminuten")
            If myIdx >= 0 Then .Lohnminuten = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "LohnminutenFertigung")
            If myIdx >= 0 Then .LohnminutenFertigung = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Lohnwert")
            If myIdx >= 0 Then .Lohnwert = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "MaterialGemeinkostenSatz")
            If myIdx >= 0 Then .MaterialGemeinkostenSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "MaterialGewinnSatz")
            If myIdx >= 0 Then .MaterialGewinnSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Materialgruppe")
            If myIdx >= 0 Then .Materialgruppe = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "MaterialKosten")
            If myIdx >= 0 Then .MaterialKosten = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Materialwert")
            If myIdx >= 0 Then .Materialwert = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Mengeneinheit")
            If myIdx >= 0 Then .Mengeneinheit = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Nachtragstyp")
            If myIdx >= 0 Then .Nachtragstyp = DataAccess.CInt(pDataReader(myIdx))
            ' IndexOf compares whole list entries, so ProjekPositiNr matches only the Nr column
            ' and not ProjekPositiNrStamm or ProjekPositiNrStammLeist.
            myIdx = myFieldNames.IndexOf(TableAlias & "Nr")
            If myIdx >= 0 Then .Nr = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "NrStamm")
            If myIdx >= 0 Then .NrStamm = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "PosArt")
            If myIdx >= 0 Then .PosArt = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "PosNr")
            If myIdx >= 0 Then .PosNr = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "PrjNr")
            If myIdx >= 0 Then .PrjNr = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Projspez")
            If myIdx >= 0 Then .Projspez = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Rabatt")
            If myIdx >= 0 Then .Rabatt = DataAccess.CDbl(pDataReader(myIdx))
            ' RecordNr is read here although insert and update never write it, so entities from a
            ' select carry their identity value.
            myIdx = myFieldNames.IndexOf(TableAlias & "RecordNr")
            If myIdx >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Schluessel")
            If myIdx >= 0 Then .Schluessel = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "SollMenge")
            If myIdx >= 0 Then .SollMenge = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Text")
            If myIdx >= 0 Then .Text = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "UnterArt")
            If myIdx >= 0 Then .UnterArt = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagArt")
            If myIdx >= 0 Then .ZuAbschlagArt = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagAufWas")
            If myIdx >= 0 Then .ZuAbschlagAufWas = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagBetrag")
            If myIdx >= 0 Then .ZuAbschlagBetrag = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagFestpreis")
            If myIdx >= 0 Then .ZuAbschlagFestpreis = DataAccess.CBool(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagFestpreisSatz")
            If myIdx >= 0 Then .ZuAbschlagFestpreisSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagFremdSatz")
            If myIdx >= 0 Then .ZuAbschlagFremdSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagLohnSatz")
            If myIdx >= 0 Then .ZuAbschlagLohnSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagMaterialSatz")
            If myIdx >= 0 Then .ZuAbschlagMaterialSatz = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagProzBetr")
            If myIdx >= 0 Then .ZuAbschlagProzBetr = DataAccess.CBool(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "ZuAbschlagBerücksichtigen")
            If myIdx >= 0 Then .ZuAbschlagBerücksichtigen = DataAccess.CBool(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "SchaetzArbZeitMann")
            If myIdx >= 0 Then .SchaetzArbZeitMann = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "SchaetzArbZeitTage")
            If myIdx >= 0 Then .SchaetzArbZeitTage = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "SchaetzArbZeitStunden")
            If myIdx >= 0 Then .SchaetzArbZeitStunden = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Intervall")
            If myIdx >= 0 Then .Intervall = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "LieferantenNr")
            If myIdx >= 0 Then .LieferantenNr = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "VerschnittBezeichnung")
            If myIdx >= 0 Then .VerschnittBezeichnung = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "VerschnittAufMenge")
            If myIdx >= 0 Then .VerschnittAufMenge = DataAccess.CBool(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Collapse")
            If myIdx >= 0 Then .Collapse = DataAccess.CBool(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Preiseinheit")
            If myIdx >= 0 Then .Preiseinheit = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Variante")
            If myIdx >= 0 Then .Variante = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "NettoMenge")
            If myIdx >= 0 Then .NettoMenge = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Reserve")
            If myIdx >= 0 Then .Reserve = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "SubunternehmerNr")
            If myIdx >= 0 Then .SubunternehmerNr = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Bauphase")
            If myIdx >= 0 Then .Bauphase = DataAccess.CInt(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "BauphaseBez")
            If myIdx >= 0 Then .BauphaseBez = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "NrStammLeist")
            If myIdx >= 0 Then .NrStammLeist = DataAccess.CStr(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Fertigstellungsgrad")
            If myIdx >= 0 Then .Fertigstellungsgrad = DataAccess.CDbl(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Rapport")
            If myIdx >= 0 Then .Rapport = DataAccess.CBool(pDataReader(myIdx))
            ' DatumVon and DatumBis are the only fields converted with CDate.
            myIdx = myFieldNames.IndexOf(TableAlias & "DatumVon")
            If myIdx >= 0 Then .DatumVon = DataAccess.CDate(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "DatumBis")
            If myIdx >= 0 Then .DatumBis = DataAccess.CDate(pDataReader(myIdx))
            myIdx = myFieldNames.IndexOf(TableAlias & "Bemerkung")
            If myIdx >= 0 Then .Bemerkung = DataAccess.CStr(pDataReader(myIdx))
        End With
        ' The entity is returned even when no column matched, so a reader without any
        ' ProjekPositi-prefixed columns yields a default ProjektPosition per row.
        Return myResult
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As ProjektPosition) As Dictionary(Of String, Object)
        Dim myDicParams As New Dictionary(Of String, Object)
        With myDicParams
            ' Example: with PropertiesFilter holding only Text, every line except the Text line is
            ' skipped, leaving a single parameter. With an empty filter, all mapped keys are
            ' added, RecordNr included.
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
            ' RecordNr enters the dictionary like any other key. Insert removes it again before
            ' executing, and the update statement does not refer to it.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
            ' For Insert this value is replaced by a new key. For Update it is both matched in the
            ' where clause and written in the set list.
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
            ' Bemerkung is the last mapped field. A new column needs a line here whose key matches
            ' its DBColumnMapping entry.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
        End With
        Return myDicParams
    End Function

    ''' <summary>
    ''' Errors are never thrown to the caller. An empty prefstrErrMsg means success, anything else
    ''' is the error text.
    ''' </summary>
    Public Sub Delete(pstrPrjNr As String, pstrSchluessel As String, pintVariante As Integer, ByRef prefstrErrMsg As String) Implements IProjektPositionRepository.Delete
        ' Rückgabe rücksetzen
        prefstrErrMsg = ""
        ' The statement deletes every row that matches all three conditions, not just the first
        ' one.
        Try
            ' Example: with pstrPrjNr empty, pstrSchluessel ABC and pintVariante 0, the where
            ' clause becomes ([PrjNr] = @PrjNr or [PrjNr] is null) and ([Schluessel] =
            ' @Schluessel) and ([Variante] = @Variante or [Variante] is null). An empty string or
            ' zero therefore also matches null columns.
            Dim mystrSql As String = "delete from " & DA.GetTableName(DBName, TableName) _
                                     & " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")") _
                                     & " and ([Schluessel] = @Schluessel" & If(String.IsNullOrEmpty(pstrSchluessel), " or [Schluessel] is null)", ")") _
                                     & " and ([Variante] = @Variante" & If(pintVariante = 0, " or [Variante] is null)", ")")
            ' All three parameters are always supplied, because @PrjNr, @Schluessel and @Variante
            ' appear in every variant of the statement, including those with the is-null
            ' alternative.
            Dim mydicParams As New Dictionary(Of String, Object)
            With mydicParams
                .Add("PrjNr", pstrPrjNr)
                .Add("Schluessel", pstrSchluessel)
                .Add("Variante", pintVariante)
            End With
            ' Löschen
            DA.DBNonQuery(DBName, mystrSql, mydicParams)
        Catch ex As Exception
            ' ErrorHelper.GetErrMsg turns the exception into the returned text, and control
            ' returns to the caller normally.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns at most one position. Errors are reported only through prefstrErrMsg.
    ''' </summary>
    Public Function GetByPrjNrSchluesselVariante(pstrPrjNr As String, pstrSchluessel As String, pintVariante As Integer, ByRef prefstrErrMsg As String) As ProjektPosition Implements IProjektPositionRepository.GetByPrjNrSchluesselVariante
        ' Nothing means either that no row matched or that an error occurred; prefstrErrMsg tells
        ' the two apart.
        Dim myResult As ProjektPosition = Nothing
        ' Rückgabe rücksetzen
        prefstrErrMsg = ""
        ' The where text mirrors the one in Delete, but every column is qualified with TableAlias
        ' because the select names the table by that alias.
        Try
            ' Je nach Quelle können mehrere Sätze gefunden werden (von P1) - deshalb nur den ersten zurückgeben
            Dim mystrAddSql As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")") _
                                        & " and (" & TableAlias & ".[Schluessel] = @Schluessel" & If(String.IsNullOrEmpty(pstrSchluessel), " or " & TableAlias & ".[Schluessel] is null)", ")") _
                                        & " and (" & TableAlias & ".[Variante] = @Variante" & If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")
            Dim mydicParams As New Dictionary(Of String, Object)
            With mydicParams
                .Add("PrjNr", pstrPrjNr)
                .Add("Schluessel", pstrSchluessel)
                .Add("Variante", pintVariante)
            End With
            ' GetList catches its own errors and returns an empty list with prefstrErrMsg set. In
            ' that case this method returns Nothing and the message passes through unchanged.
            Dim myList = GetList(mystrAddSql, mydicParams, prefstrErrMsg)
            ' When nothing matches, the result stays Nothing and prefstrErrMsg keeps whatever
            ' GetList set, which is empty on success.
            If myList.Count > 0 Then myResult = myList(0) ' nur das Erste zurückgeben ...
        Catch ex As Exception
            ' Catches anything thrown outside GetList, whose own errors are already reported
            ' through prefstrErrMsg.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return myResult
    End Function

    ''' <summary>
    ''' pstrAddSQL is appended after the cached select with a space, so it must start with a where
    ''' or order clause that uses TableAlias. On error, whatever was collected is discarded and an
    ''' empty list is returned.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ProjektPosition)
        ' Starts as an empty list, so callers never receive Nothing, even when the query fails.
        Dim myResult As New List(Of ProjektPosition)
        ' Rückgabe rücksetzen
        prefstrErrMsg = ""
        ' DA.DBSelect runs the cached select, then a space, then pstrAddSQL, and calls
        ' CreateEntityFromDataReader per row. It returns a List(Of Object), and OfType copies the
        ' ProjektPosition items into a typed list. The public GetList passes an empty string,
        ' leaving only a trailing space.
        Try
            ' SQL bilden
            Dim mystrSelect As String = SQLSelectString & " " & pstrAddSQL
            ' DB abfragen und Liste bilden
            myResult = CType(DA.DBSelect(DBName, mystrSelect, pdicParams, AddressOf CreateEntityFromDataReader), List(Of Object)).OfType(Of ProjektPosition).ToList
        Catch ex As Exception
            ' On failure myResult keeps the empty starting list, because the assignment in the Try
            ' never completed.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        ' Returns the filled list on success or the empty list on error; only prefstrErrMsg
        ' distinguishes an error from a query that found no rows.
        Return myResult
    End Function

    ''' <summary>
    ''' Returns every row of the table, with no where clause and no parameters.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ProjektPosition) Implements IProjektPositionRepository.GetList
        ' ohne zusätzliches SQL abrufen
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' On error, returns an empty list and sets prefstrErrMsg.
    ''' </summary>
    Public Function GetListByPrjNr(pstrPrjNr As String, pintVariante As Integer, ByRef prefstrErrMsg As String) As List(Of ProjektPosition) Implements IProjektPositionRepository.GetListByPrjNr
        ' Unlike GetByPrjNrSchluesselVariante, Variante is compared by plain equality here, so a
        ' pintVariante of 0 does not match rows whose Variante is null. An empty pstrPrjNr still
        ' also matches null PrjNr.
        Dim myResult As New List(Of ProjektPosition)
        ' Rückgabe rücksetzen
        prefstrErrMsg = ""
        Try
            ' Example: with pstrPrjNr 100 and pintVariante 2, the clause is where
            ' (ProjekPositi.[PrjNr] = @PrjNr) and ProjekPositi.[Variante] = @Variante Order By
            ' ProjekPositi.[LfdNr], so the list comes back in LfdNr order.
            Dim mystrAddSql As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")") _
                                        & " and " & TableAlias & ".[Variante] = @Variante Order By " & TableAlias & ".[LfdNr]"
            Dim mydicParams As New Dictionary(Of String, Object)
            With mydicParams
                .Add("PrjNr", pstrPrjNr)
                .Add("Variante", pintVariante)
            End With
            ' GetList resets and fills prefstrErrMsg itself. On its own errors it returns an empty
            ' list, which is handed straight back.
            myResult = GetList(mystrAddSql, mydicParams, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return myResult
    End Function

    ''' <summary>
    ''' RecordNr is never inserted because it is an identity column. Columns outside
    ''' PropertiesFilter are not inserted.
    ''' </summary>
    Public Sub Insert(pEntity As ProjektPosition, ByRef prefstrErrMsg As String) Implements IProjektPositionRepository.Insert
        ' Rückgabe rücksetzen
        prefstrErrMsg = ""
        Try
            ' Reading SQLInsertString builds the statement on first use for the current filter,
            ' and that is where a missing connection first throws. The Catch turns that exception
            ' into the error text.
            Dim mystrSQL As String = SQLInsertString
            Dim myDicParams = CreateParamsDictFromEntity(pEntity)
            ' Insert always replaces the entity's Schluessel with a fresh key of 32 uppercase hex
            ' digits, the 36-character Guid text minus its four hyphens. The new key is not
            ' written back to pEntity, so a caller that needs it must read the row again.
            myDicParams("Schluessel") = Guid.NewGuid.ToString.Replace("-", "").ToUpper
            ' Removing RecordNr keeps the parameters aligned with the insert text, which leaves
            ' out that identity column.
            myDicParams.Remove("RecordNr") 'Autovalue
            ' Eintragen
            DA.DBNonQuery(DBName, mystrSQL, myDicParams)
        Catch ex As Exception
            ' On any failure nothing is reported back except this text; pEntity is never changed,
            ' whether the call succeeds or fails.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Matches rows by PrjNr, Schluessel and Variante, never by RecordNr.
    ''' </summary>
    Public Sub Update(pEntity As ProjektPosition, ByRef prefstrErrMsg As String) Implements IProjektPositionRepository.Update
        ' Rückgabe rücksetzen
        prefstrErrMsg = ""
        Try
            ' Starts from the cached set list. The where clause is appended on every call because
            ' its is-null alternatives depend on this entity's PrjNr, Schluessel and Variante.
            ' Example: PrjNr 100, an empty Schluessel and Variante 3 give where ([PrjNr] = @PrjNr)
            ' and ([Schluessel] = @Schluessel or [Schluessel] is null) and ([Variante] =
            ' @Variante).
            Dim mystrSQL As String = SQLUpdateString
            ' The where clause reuses the @PrjNr, @Schluessel and @Variante parameters from
            ' CreateParamsDictFromEntity. When PropertiesFilter is not empty it must contain
            ' PrjNr, Schluessel and Variante, or those parameters are missing. Those three columns
            ' are also in the set list and are written back with the same values they are matched
            ' on.
            mystrSQL = mystrSQL & " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pEntity.PrjNr), " or [PrjNr] is null)", ")") _
                                     & " and ([Schluessel] = @Schluessel" & If(String.IsNullOrEmpty(pEntity.Schluessel), " or [Schluessel] is null)", ")") _
                                     & " and ([Variante] = @Variante" & If(pEntity.Variante = 0, " or [Variante] is null)", ")")
            ' The one filtered parameter set serves both the set list and the where clause, so
            ' every row the where clause matches receives the same values.
            Dim myDicParams = CreateParamsDictFromEntity(pEntity)
            ' Speichern
            DA.DBNonQuery(DBName, mystrSQL, myDicParams)
        Catch ex As Exception
            ' Same reporting as Insert: the text replaces the empty value set at the start, and
            ' the caller checks it to detect failure.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
#End Region

End Class 'ProjektPositionRepository
End Namespace
