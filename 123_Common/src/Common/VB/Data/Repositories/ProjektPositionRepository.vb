' Maps ProjektPosition objects to rows of the table that DataAccess resolves from DBName and
' TableName, and offers reading, inserting, updating and deleting them. A shared dictionary of
' property names to column names drives three SQL strings that each instance builds lazily and
' caches, one each for select, insert and update. The instance's PropertiesFilter narrows both
' those strings and the parameter dictionaries to the listed properties, and any change to the
' filter clears the caches so the next use rebuilds them. Reads run through the private GetList,
' which appends a where clause to the cached select and hands CreateEntityFromDataReader to
' DA.DBSelect; writes send CreateParamsDictFromEntity's dictionary to DA.DBNonQuery. Public
' methods do not rethrow: each clears its ByRef error message first and fills it from
' ErrorHelper.GetErrMsg when an exception is caught, so callers must check that message.
Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Extensions

Namespace Common.VB.Data.Repositories
  Public Class ProjektPositionRepository

#Region "Fields"

    ''' <summary>
    ''' Set only by the constructor; every query, table-name lookup and non-query of this instance
    ''' goes through this object.
    ''' </summary>
    Private _DA As DataAccess

#End Region 'Fields

#Region "Properties"

    Private ReadOnly Property DA As DataAccess
      Get
        Return _DA
      End Get
    End Property

    ''' <summary>
    ''' Shared by all instances and built on first access; keys are entity property names and double
    ''' as SQL parameter names, values are the database column names, so a renamed column only needs
    ''' its value changed here. The three SQL builders enumerate this dictionary, so the column
    ''' order of generated SQL follows it. A key added twice would make Add throw on first access,
    ''' and every later access would retry and throw again.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
      Get
        If IsNothing(_DBColumnMapping) Then
          _DBColumnMapping = New Dictionary(Of String, String)
          ' Entity.Property         DB.Feld                   
          With _DBColumnMapping
            ' A new mapped property also needs its own block in CreateEntityFromDataReader and in
            ' CreateParamsDictFromEntity; a key present here but missing there is selected and
            ' written as a column without ever reaching the entity or getting a parameter value.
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
    ''' Passed as the database identifier to every DataAccess call in this class, and its first six
    ''' characters form the start of TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
      Get
        Return "Projek"
      End Get
    End Property

    ''' <summary>
    ''' An empty filter means every mapped property; otherwise only mapping keys contained in it
    ''' take part in select, insert, update and parameter building. String matching is exact and
    ''' case-sensitive, and names that are not mapping keys simply match nothing. Each instance owns
    ''' its own collection, so narrowing one repository does not affect others.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)

    Private ReadOnly Property SQLInsertString As String
      Get
        If String.IsNullOrEmpty(_SQLInsertString) Then
          Dim objStrBuildSQL As New Text.StringBuilder
          Dim dicColMapping As New Dictionary(Of String, String)
          Dim lstColNames As List(Of String)
          Dim lstParamNames As List(Of String)
          For Each kvpColMapping In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColMapping.Key) Then
              dicColMapping.Add(kvpColMapping.Key, kvpColMapping.Value)
            End If
          Next
          ' RecordNr is never written on insert, which keeps this column list in step with the
          ' parameter dictionary Insert sends, from which RecordNr is also removed.
          dicColMapping.Remove("RecordNr")
          ' Values and Keys of one dictionary enumerate in corresponding order, so the column at
          ' position i is always paired with the parameter at position i in the values list.
          lstColNames = dicColMapping.Values.ToList
          lstParamNames = dicColMapping.Keys.ToList
          ' The concrete table name comes from DataAccess, which gets both the database and the
          ' table identifier.
          objStrBuildSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
          objStrBuildSQL.Append(" ([" & String.Join("], [", lstColNames) & "])")
          objStrBuildSQL.Append(" values (@" & String.Join(", @", lstParamNames) & ")")
          _SQLInsertString = objStrBuildSQL.ToString
        End If
        Return _SQLInsertString
      End Get
    End Property

    Private _SQLInsertString As String = ""

    ''' <summary>
    ''' Builds a select that prefixes every output column with TableAlias, so a row comes back with
    ''' names like ProjekPositiPrjNr for column PrjNr. CreateEntityFromDataReader searches for
    ''' exactly those prefixed names, and the where clauses built by callers refer to the table
    ''' through the same alias.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
      Get
        If String.IsNullOrEmpty(_SQLSelectString) Then
          Dim objStrBuildSQL As New Text.StringBuilder
          Dim dicColMapping As New Dictionary(Of String, String)
          For Each kvpColMapping In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColMapping.Key) Then
              dicColMapping.Add(kvpColMapping.Key, kvpColMapping.Value)
            End If
          Next
          objStrBuildSQL.Append("select ")
          For Each kvpColMapping In dicColMapping
            ' With TableAlias "ProjekPositi" and key "Text" this appends ProjekPositi.[Text] as
            ' [ProjekPositiText] followed by a comma and a space.
            objStrBuildSQL.Append(TableAlias & ".[" & kvpColMapping.Value & "] as [" & TableAlias _
                                  & kvpColMapping.Key & "], ")
          Next
          ' Drops the comma and space that the loop leaves after the last column, before the from
          ' clause is appended.
          objStrBuildSQL.Remove(objStrBuildSQL.Length - 2, 2)
          ' The table is aliased as TableAlias so that where clauses written as
          ' ProjekPositi.[Column] resolve against it.
          objStrBuildSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
          _SQLSelectString = objStrBuildSQL.ToString
        End If
        Return _SQLSelectString
      End Get
    End Property

    Private _SQLSelectString As String = ""

    Private ReadOnly Property SQLUpdateString As String
      Get
        If String.IsNullOrEmpty(_SQLUpdateString) Then
          Dim objStrBuildSQL As New Text.StringBuilder
          Dim dicColMapping As New Dictionary(Of String, String)
          For Each kvpColMapping In DBColumnMapping
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColMapping.Key) Then
              dicColMapping.Add(kvpColMapping.Key, kvpColMapping.Value)
            End If
          Next
          ' RecordNr is the row key used in the where clause and is never assigned in the set
          ' list.
          dicColMapping.Remove("RecordNr")
          objStrBuildSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
          For Each kvpColMapping In dicColMapping
            objStrBuildSQL.Append("[" & kvpColMapping.Value & "]=@" & kvpColMapping.Key & ", ")
          Next
          ' Removes the trailing comma and space after the last assignment.
          objStrBuildSQL.Remove(objStrBuildSQL.Length - 2, 2)
          _SQLUpdateString = objStrBuildSQL.ToString
        End If
        Return _SQLUpdateString
      End Get
    End Property

    Private _SQLUpdateString As String = ""

    ''' <summary>
    ''' Evaluates to "ProjekPositi": Left("Projek", 6) is "Projek" and Left("Position2", 6) is
    ''' "Positi". Changing DBName or TableName changes every alias and every prefixed column name
    ''' the reader expects, but both sides derive from this property and stay consistent.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
      Get
        Return Left(DBName, 6) & Left(TableName, 6)
      End Get
    End Property

    ''' <summary>
    ''' Combined with DBName in GetTableName to name the physical table, and its first six
    ''' characters complete TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property TableName As String
      Get
        Return "Position2"
      End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until DBColumnMapping is first read.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Runs on every Add, Remove, Clear or replacement in PropertiesFilter; emptying the three
    ''' cached strings makes each property getter rebuild its SQL from the current filter on next
    ''' use, so the filter may be changed at any time between calls.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
      ' Felder wurden dem Filter hinzugefügt oder entfernt
      _SQLInsertString = String.Empty
      _SQLSelectString = String.Empty
      _SQLUpdateString = String.Empty
    End Sub

    ''' <summary>
    ''' The handler pairing leaves exactly one subscription; on the freshly created collection the
    ''' RemoveHandler finds nothing to detach.
    ''' </summary>
    Public Sub New(ByVal pDA As DataAccess)
      _DA = pDA
      RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
      AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Shared so it can be handed to DA.DBSelect as a delegate, which calls it per row. It reads
    ''' the reader's column names once, then for each property looks for the name TableAlias plus
    ''' the property name; a property whose column was not selected, for example because
    ''' PropertiesFilter excluded it, keeps the value a new ProjektPosition starts with. Conversions
    ''' go through the DataAccess helpers CDbl, CInt, CStr, CBool and CDate.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As ProjektPosition
      ' Creates an array of FieldCount placeholder integers only to enumerate the indexes 0 to
      ' FieldCount-1 and map each to its column name; with three fields the list holds the names
      ' at ordinals 0, 1 and 2. With no fields the array bound is -1, the list is empty, and every
      ' lookup below misses.
      Dim objLstColumnNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).
                                                  Select(Function(intZero, intIndex) pDataReader.GetName(intIndex)).ToList
      Dim intOrdinal As Integer
      Dim objResult As New ProjektPosition
      With objResult

        '  Arbeitsminuten
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Arbeitsminuten")
        ' IndexOf on the name list returns -1 when the aliased column is absent, so a negative
        ' ordinal skips the assignment; each block below follows this same pattern.
        If intOrdinal >= 0 Then
          .Arbeitsminuten = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  BereichBis
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BereichBis")
        If intOrdinal >= 0 Then
          .BereichBis = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  BereichVon
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BereichVon")
        If intOrdinal >= 0 Then
          .BereichVon = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Bezeichnung
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Bezeichnung")
        If intOrdinal >= 0 Then
          .Bezeichnung = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  BildDruck
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BildDruck")
        If intOrdinal >= 0 Then
          .BildDruck = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  BildPfad
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BildPfad")
        If intOrdinal >= 0 Then
          .BildPfad = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  BildPfadAufmaßBer
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BildPfadAufmaßBer")
        If intOrdinal >= 0 Then
          .BildPfadAufmaßBer = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  EHPreis
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "EHPreis")
        If intOrdinal >= 0 Then
          .EHPreis = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Festpreis
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Festpreis")
        If intOrdinal >= 0 Then
          .Festpreis = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  FremdKosten
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "FremdKosten")
        If intOrdinal >= 0 Then
          .FremdKosten = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  FremdGemeinkostenSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "FremdGemeinkostenSatz")
        If intOrdinal >= 0 Then
          .FremdGemeinkostenSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  FremdGewinnSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "FremdGewinnSatz")
        If intOrdinal >= 0 Then
          .FremdGewinnSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Fremdgruppe
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Fremdgruppe")
        If intOrdinal >= 0 Then
          .Fremdgruppe = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  GewinnVerrechnungstyp
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "GewinnVerrechnungstyp")
        If intOrdinal >= 0 Then
          .GewinnVerrechnungstyp = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  HauptpositionsArt
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "HauptpositionsArt")
        If intOrdinal >= 0 Then
          .HauptpositionsArt = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Herkunft
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Herkunft")
        If intOrdinal >= 0 Then
          .Herkunft = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  IstMenge
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "IstMenge")
        If intOrdinal >= 0 Then
          .IstMenge = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  IstMengenText
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "IstMengenText")
        If intOrdinal >= 0 Then
          .IstMengenText = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  LfdNr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "LfdNr")
        If intOrdinal >= 0 Then
          .LfdNr = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  LohnBezahlt
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "LohnBezahlt")
        If intOrdinal >= 0 Then
          .LohnBezahlt = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  LohnGemeinkostenSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "LohnGemeinkostenSatz")
        If intOrdinal >= 0 Then
          .LohnGemeinkostenSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  LohnGewinnSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "LohnGewinnSatz")
        If intOrdinal >= 0 Then
          .LohnGewinnSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Lohngruppe
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Lohngruppe")
        If intOrdinal >= 0 Then
          .Lohngruppe = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Lohnminuten
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Lohnminuten")
        If intOrdinal >= 0 Then
          .Lohnminuten = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  LohnminutenFertigung
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "LohnminutenFertigung")
        If intOrdinal >= 0 Then
          .LohnminutenFertigung = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Lohnwert
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Lohnwert")
        If intOrdinal >= 0 Then
          .Lohnwert = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  MaterialGemeinkostenSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "MaterialGemeinkostenSatz")
        If intOrdinal >= 0 Then
          .MaterialGemeinkostenSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  MaterialGewinnSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "MaterialGewinnSatz")
        If intOrdinal >= 0 Then
          .MaterialGewinnSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Materialgruppe
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Materialgruppe")
        If intOrdinal >= 0 Then
          .Materialgruppe = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  MaterialKosten
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "MaterialKosten")
        If intOrdinal >= 0 Then
          .MaterialKosten = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Materialwert
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Materialwert")
        If intOrdinal >= 0 Then
          .Materialwert = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Mengeneinheit
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Mengeneinheit")
        If intOrdinal >= 0 Then
          .Mengeneinheit = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  Nachtragstyp
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Nachtragstyp")
        If intOrdinal >= 0 Then
          .Nachtragstyp = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Nr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Nr")
        If intOrdinal >= 0 Then
          .Nr = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  NrStamm
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "NrStamm")
        If intOrdinal >= 0 Then
          .NrStamm = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  PosArt
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "PosArt")
        If intOrdinal >= 0 Then
          .PosArt = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  PosNr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "PosNr")
        If intOrdinal >= 0 Then
          .PosNr = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  PrjNr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "PrjNr")
        If intOrdinal >= 0 Then
          .PrjNr = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  Projspez
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Projspez")
        If intOrdinal >= 0 Then
          .Projspez = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Rabatt
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Rabatt")
        If intOrdinal >= 0 Then
          .Rabatt = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  RecordNr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "RecordNr")
        If intOrdinal >= 0 Then
          .RecordNr = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Schluessel
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Schluessel")
        If intOrdinal >= 0 Then
          .Schluessel = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  SollMenge
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "SollMenge")
        If intOrdinal >= 0 Then
          .SollMenge = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Text
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Text")
        If intOrdinal >= 0 Then
          .Text = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  UnterArt
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "UnterArt")
        If intOrdinal >= 0 Then
          .UnterArt = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagArt
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagArt")
        If intOrdinal >= 0 Then
          .ZuAbschlagArt = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagAufWas
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagAufWas")
        If intOrdinal >= 0 Then
          .ZuAbschlagAufWas = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagBetrag
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagBetrag")
        If intOrdinal >= 0 Then
          .ZuAbschlagBetrag = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagFestpreis
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagFestpreis")
        If intOrdinal >= 0 Then
          .ZuAbschlagFestpreis = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagFestpreisSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagFestpreisSatz")
        If intOrdinal >= 0 Then
          .ZuAbschlagFestpreisSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagFremdSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagFremdSatz")
        If intOrdinal >= 0 Then
          .ZuAbschlagFremdSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagLohnSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagLohnSatz")
        If intOrdinal >= 0 Then
          .ZuAbschlagLohnSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagMaterialSatz
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagMaterialSatz")
        If intOrdinal >= 0 Then
          .ZuAbschlagMaterialSatz = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagProzBetr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagProzBetr")
        If intOrdinal >= 0 Then
          .ZuAbschlagProzBetr = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  ZuAbschlagBerücksichtigen
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ZuAbschlagBerücksichtigen")
        If intOrdinal >= 0 Then
          .ZuAbschlagBerücksichtigen = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  SchaetzArbZeitMann
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "SchaetzArbZeitMann")
        If intOrdinal >= 0 Then
          .SchaetzArbZeitMann = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  SchaetzArbZeitTage
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "SchaetzArbZeitTage")
        If intOrdinal >= 0 Then
          .SchaetzArbZeitTage = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  SchaetzArbZeitStunden
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "SchaetzArbZeitStunden")
        If intOrdinal >= 0 Then
          .SchaetzArbZeitStunden = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Intervall
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Intervall")
        If intOrdinal >= 0 Then
          .Intervall = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  LieferantenNr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "LieferantenNr")
        If intOrdinal >= 0 Then
          .LieferantenNr = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  VerschnittBezeichnung
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "VerschnittBezeichnung")
        If intOrdinal >= 0 Then
          .VerschnittBezeichnung = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  VerschnittAufMenge
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "VerschnittAufMenge")
        If intOrdinal >= 0 Then
          .VerschnittAufMenge = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  Collapse
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Collapse")
        If intOrdinal >= 0 Then
          .Collapse = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  Preiseinheit
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Preiseinheit")
        If intOrdinal >= 0 Then
          .Preiseinheit = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  Variante
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Variante")
        If intOrdinal >= 0 Then
          .Variante = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  NettoMenge
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "NettoMenge")
        If intOrdinal >= 0 Then
          .NettoMenge = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Reserve
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Reserve")
        If intOrdinal >= 0 Then
          .Reserve = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  SubunternehmerNr
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "SubunternehmerNr")
        If intOrdinal >= 0 Then
          .SubunternehmerNr = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  Bauphase
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Bauphase")
        If intOrdinal >= 0 Then
          .Bauphase = DataAccess.CInt(pDataReader(intOrdinal))
        End If

        '  BauphaseBez
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BauphaseBez")
        If intOrdinal >= 0 Then
          .BauphaseBez = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  NrStammLeist
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "NrStammLeist")
        If intOrdinal >= 0 Then
          .NrStammLeist = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  Fertigstellungsgrad
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Fertigstellungsgrad")
        If intOrdinal >= 0 Then
          .Fertigstellungsgrad = DataAccess.CDbl(pDataReader(intOrdinal))
        End If

        '  Rapport
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Rapport")
        If intOrdinal >= 0 Then
          .Rapport = DataAccess.CBool(pDataReader(intOrdinal))
        End If

        '  DatumVon
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "DatumVon")
        If intOrdinal >= 0 Then
          .DatumVon = DataAccess.CDate(pDataReader(intOrdinal))
        End If

        '  DatumBis
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "DatumBis")
        If intOrdinal >= 0 Then
          .DatumBis = DataAccess.CDate(pDataReader(intOrdinal))
        End If

        '  Bemerkung
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "Bemerkung")
        If intOrdinal >= 0 Then
          .Bemerkung = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  BearbeitetAm
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BearbeitetAm")
        If intOrdinal >= 0 Then
          .BearbeitetAm = DataAccess.CDate(pDataReader(intOrdinal))
        End If

        '  ErstelltAm
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ErstelltAm")
        If intOrdinal >= 0 Then
          .ErstelltAm = DataAccess.CDate(pDataReader(intOrdinal))
        End If

        '  BearbeitetVon
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "BearbeitetVon")
        If intOrdinal >= 0 Then
          .BearbeitetVon = DataAccess.CStr(pDataReader(intOrdinal))
        End If

        '  ErstelltVon
        intOrdinal = objLstColumnNames.IndexOf(TableAlias & "ErstelltVon")
        If intOrdinal >= 0 Then
          .ErstelltVon = DataAccess.CStr(pDataReader(intOrdinal))
        End If

      End With
      Return objResult
    End Function

    Private Function CreateParamsDictFromEntity(ByVal pEntity As ProjektPosition) As Dictionary(Of String, Object)
      Dim dicResult As New Dictionary(Of String, Object)
      With dicResult
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Arbeitsminuten") Then
          .Add("Arbeitsminuten", pEntity.Arbeitsminuten)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BereichBis") Then
          .Add("BereichBis", pEntity.BereichBis)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BereichVon") Then
          .Add("BereichVon", pEntity.BereichVon)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then
          .Add("Bezeichnung", pEntity.Bezeichnung)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildDruck") Then
          .Add("BildDruck", pEntity.BildDruck)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildPfad") Then
          .Add("BildPfad", pEntity.BildPfad)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BildPfadAufmaßBer") Then
          .Add("BildPfadAufmaßBer", pEntity.BildPfadAufmaßBer)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("EHPreis") Then
          .Add("EHPreis", pEntity.EHPreis)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Festpreis") Then
          .Add("Festpreis", pEntity.Festpreis)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FremdKosten") Then
          .Add("FremdKosten", pEntity.FremdKosten)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FremdGemeinkostenSatz") Then
          .Add("FremdGemeinkostenSatz", pEntity.FremdGemeinkostenSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FremdGewinnSatz") Then
          .Add("FremdGewinnSatz", pEntity.FremdGewinnSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fremdgruppe") Then
          .Add("Fremdgruppe", pEntity.Fremdgruppe)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GewinnVerrechnungstyp") Then
          .Add("GewinnVerrechnungstyp", pEntity.GewinnVerrechnungstyp)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HauptpositionsArt") Then
          .Add("HauptpositionsArt", pEntity.HauptpositionsArt)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Herkunft") Then
          .Add("Herkunft", pEntity.Herkunft)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstMenge") Then
          .Add("IstMenge", pEntity.IstMenge)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstMengenText") Then
          .Add("IstMengenText", pEntity.IstMengenText)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LfdNr") Then
          .Add("LfdNr", pEntity.LfdNr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnBezahlt") Then
          .Add("LohnBezahlt", pEntity.LohnBezahlt)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnGemeinkostenSatz") Then
          .Add("LohnGemeinkostenSatz", pEntity.LohnGemeinkostenSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnGewinnSatz") Then
          .Add("LohnGewinnSatz", pEntity.LohnGewinnSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohngruppe") Then
          .Add("Lohngruppe", pEntity.Lohngruppe)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnminuten") Then
          .Add("Lohnminuten", pEntity.Lohnminuten)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LohnminutenFertigung") Then
          .Add("LohnminutenFertigung", pEntity.LohnminutenFertigung)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohnwert") Then
          .Add("Lohnwert", pEntity.Lohnwert)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MaterialGemeinkostenSatz") Then
          .Add("MaterialGemeinkostenSatz", pEntity.MaterialGemeinkostenSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MaterialGewinnSatz") Then
          .Add("MaterialGewinnSatz", pEntity.MaterialGewinnSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialgruppe") Then
          .Add("Materialgruppe", pEntity.Materialgruppe)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MaterialKosten") Then
          .Add("MaterialKosten", pEntity.MaterialKosten)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Materialwert") Then
          .Add("Materialwert", pEntity.Materialwert)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mengeneinheit") Then
          .Add("Mengeneinheit", pEntity.Mengeneinheit)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nachtragstyp") Then
          .Add("Nachtragstyp", pEntity.Nachtragstyp)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nr") Then
          .Add("Nr", pEntity.Nr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NrStamm") Then
          .Add("NrStamm", pEntity.NrStamm)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosArt") Then
          .Add("PosArt", pEntity.PosArt)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PosNr") Then
          .Add("PosNr", pEntity.PosNr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then
          .Add("PrjNr", pEntity.PrjNr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projspez") Then
          .Add("Projspez", pEntity.Projspez)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then
          .Add("Rabatt", pEntity.Rabatt)
        End If
        ' Included here for completeness; Insert discards it because the column is not written,
        ' and Update moves the entity's value into the where parameter.
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
          .Add("RecordNr", pEntity.RecordNr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Schluessel") Then
          .Add("Schluessel", pEntity.Schluessel)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SollMenge") Then
          .Add("SollMenge", pEntity.SollMenge)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Text") Then
          .Add("Text", pEntity.Text)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UnterArt") Then
          .Add("UnterArt", pEntity.UnterArt)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagArt") Then
          .Add("ZuAbschlagArt", pEntity.ZuAbschlagArt)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagAufWas") Then
          .Add("ZuAbschlagAufWas", pEntity.ZuAbschlagAufWas)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagBetrag") Then
          .Add("ZuAbschlagBetrag", pEntity.ZuAbschlagBetrag)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagFestpreis") Then
          .Add("ZuAbschlagFestpreis", pEntity.ZuAbschlagFestpreis)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagFestpreisSatz") Then
          .Add("ZuAbschlagFestpreisSatz", pEntity.ZuAbschlagFestpreisSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagFremdSatz") Then
          .Add("ZuAbschlagFremdSatz", pEntity.ZuAbschlagFremdSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagLohnSatz") Then
          .Add("ZuAbschlagLohnSatz", pEntity.ZuAbschlagLohnSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagMaterialSatz") Then
          .Add("ZuAbschlagMaterialSatz", pEntity.ZuAbschlagMaterialSatz)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagProzBetr") Then
          .Add("ZuAbschlagProzBetr", pEntity.ZuAbschlagProzBetr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZuAbschlagBerücksichtigen") Then
          .Add("ZuAbschlagBerücksichtigen", pEntity.ZuAbschlagBerücksichtigen)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchaetzArbZeitMann") Then
          .Add("SchaetzArbZeitMann", pEntity.SchaetzArbZeitMann)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchaetzArbZeitTage") Then
          .Add("SchaetzArbZeitTage", pEntity.SchaetzArbZeitTage)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SchaetzArbZeitStunden") Then
          .Add("SchaetzArbZeitStunden", pEntity.SchaetzArbZeitStunden)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Intervall") Then
          .Add("Intervall", pEntity.Intervall)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantenNr") Then
          .Add("LieferantenNr", pEntity.LieferantenNr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VerschnittBezeichnung") Then
          .Add("VerschnittBezeichnung", pEntity.VerschnittBezeichnung)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VerschnittAufMenge") Then
          .Add("VerschnittAufMenge", pEntity.VerschnittAufMenge)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Collapse") Then
          .Add("Collapse", pEntity.Collapse)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Preiseinheit") Then
          .Add("Preiseinheit", pEntity.Preiseinheit)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Variante") Then
          .Add("Variante", pEntity.Variante)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NettoMenge") Then
          .Add("NettoMenge", pEntity.NettoMenge)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reserve") Then
          .Add("Reserve", pEntity.Reserve)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SubunternehmerNr") Then
          .Add("SubunternehmerNr", pEntity.SubunternehmerNr)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bauphase") Then
          .Add("Bauphase", pEntity.Bauphase)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BauphaseBez") Then
          .Add("BauphaseBez", pEntity.BauphaseBez)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NrStammLeist") Then
          .Add("NrStammLeist", pEntity.NrStammLeist)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fertigstellungsgrad") Then
          .Add("Fertigstellungsgrad", pEntity.Fertigstellungsgrad)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rapport") Then
          .Add("Rapport", pEntity.Rapport)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumVon") Then
          .Add("DatumVon", pEntity.DatumVon)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatumBis") Then
          .Add("DatumBis", pEntity.DatumBis)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then
          .Add("Bemerkung", pEntity.Bemerkung)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then
          .Add("BearbeitetAm", pEntity.BearbeitetAm)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltAm") Then
          .Add("ErstelltAm", pEntity.ErstelltAm)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then
          .Add("BearbeitetVon", pEntity.BearbeitetVon)
        End If
        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ErstelltVon") Then
          .Add("ErstelltVon", pEntity.ErstelltVon)
        End If
      End With

      Return dicResult
    End Function

    ''' <summary>
    ''' Deletes the row with the given RecordNr together with the Arbeitsfortschritt rows tied to it
    ''' through PrjNr, Variante and Schluessel. Any failure leaves the message set and returns
    ''' early; the child deletes and the row delete share one transaction scope.
    ''' </summary>
    Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""
      Try

        '  Bestehenden Datensatz laden
        Dim objRepository As New ProjektPositionRepository(DA)
        objRepository.PropertiesFilter.Add("RecordNr")
        objRepository.PropertiesFilter.Add("PrjNr")
        objRepository.PropertiesFilter.Add("Schluessel")
        objRepository.PropertiesFilter.Add("Variante")
        ' When no row has this RecordNr the result is Nothing with an empty message, so the child
        ' lookup below fails on objEntity and the Catch turns that exception into the error
        ' message.
        Dim objEntity As ProjektPosition = objRepository.GetByRecordNr(pintRecordNr, prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
          Exit Sub
        End If

        '  Abh entitäten loeschen
        'Arbeitsfortschritt Select
        Dim objArbeitsfortschrittRepository As New ArbeitsfortschrittRepository(DA)
        ' Only RecordNr of each dependent row is needed, because its Delete is called by key.
        objArbeitsfortschrittRepository.PropertiesFilter.Add("RecordNr")
        ' The dependent rows are those matching the loaded row's PrjNr, Variante and Schluessel,
        ' the three values fetched through the narrowed filter above.
        Dim objArbeitsfortschrittList As List(Of Arbeitsfortschritt) = objArbeitsfortschrittRepository.GetListByPosColumns(objEntity.PrjNr, objEntity.Variante, objEntity.Schluessel, prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
          Exit Sub
        End If

        ' Complete is reached only after every dependent delete and the row delete succeed;
        ' leaving the Using through Exit Sub or an exception disposes the scope without marking it
        ' complete.
        Using tcope = TransactionScopeFactory.CreateScope
          For Each objToDelete In objArbeitsfortschrittList
            ' Each dependent delete reports through the same ByRef message, so the first non-empty
            ' message stops the loop and leaves the method.
            objArbeitsfortschrittRepository.Delete(objToDelete.RecordNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
              Exit Sub
            End If
          Next

          '  Löschen
          Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & _
                                 " where [RecordNr] = @RecordNr"

          '  Parameter dictionary erstellen
          Dim dicParams As New Dictionary(Of String, Object)
          ' The key comes from the argument, not from the loaded entity, although both are the
          ' same value when the load succeeded.
          dicParams.Add("RecordNr", pintRecordNr)

          '  Löschen
          DA.DBNonQuery(DBName, strSQL, dicParams)

          tcope.Complete()
        End Using

      Catch ex As Exception
        ' Covers failures before and inside the transaction scope alike, replacing any earlier
        ' message.
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

    End Sub

    ''' <summary>
    ''' Runs through this instance's PropertiesFilter, so only filtered properties are filled on the
    ''' returned entity. Returns the first matching row or Nothing; an error inside GetList yields
    ''' an empty list, hence Nothing, with the message set.
    ''' </summary>
    Public Function GetByRecordNr(ByVal pintRecordNr As Integer,
                                  ByRef prefstrErrMsg As String) As ProjektPosition

      Dim objResult As ProjektPosition = Nothing
      prefstrErrMsg = ""
      Try
        ' Uses TableAlias because the select names the table by that alias.
        Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", pintRecordNr)
        Dim objLstResults As List(Of ProjektPosition) = GetList(strAddSQL, dicParams, prefstrErrMsg)
        If objLstResults.Count > 0 Then
          objResult = objLstResults.Item(0)
        End If
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return objResult

    End Function

    Public Function GetByUniqueColumns(ByVal pstrPrjNr As String,
                                       ByVal pstrSchluessel As String,
                                       ByVal pintVariante As Integer,
                                       ByRef prefstrErrMsg As String) As ProjektPosition

      Dim objResult As ProjektPosition = Nothing
      prefstrErrMsg = ""
      Try
        Dim strAddSQL As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & _
                                  If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[Schluessel] = @Schluessel" & _
                     If(String.IsNullOrEmpty(pstrSchluessel), " or " & TableAlias & ".[Schluessel] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & _
                     If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")
        ' All three parameters are sent even when their value is empty or zero, because each
        ' clause still references its @parameter alongside the is null test.
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("PrjNr", pstrPrjNr)
        dicParams.Add("Schluessel", pstrSchluessel)
        dicParams.Add("Variante", pintVariante)
        Dim objLstResults As List(Of ProjektPosition) = GetList(strAddSQL, dicParams, prefstrErrMsg)
        If objLstResults.Count > 0 Then
          objResult = objLstResults.Item(0)
        End If
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return objResult

    End Function

    ''' <summary>
    ''' Joins the cached select, a space and the caller's clause, runs it through DA.DBSelect with
    ''' CreateEntityFromDataReader as row factory, and keeps the ProjektPosition items of the
    ''' result. On an exception the list created at the start is returned empty and the message is
    ''' set, so callers get an empty list rather than Nothing.
    ''' </summary>
    Private Function GetList(ByVal pstrAddSQL As String,
                    ByVal pdicParams As Dictionary(Of String, Object),
                    ByRef prefstrErrMsg As String) As List(Of ProjektPosition)

      Dim objResult As New List(Of ProjektPosition)
      prefstrErrMsg = ""
      Try
        Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
        objResult = DA.DBSelect(DBName, strSQL, pdicParams,
                                AddressOf CreateEntityFromDataReader, Nothing).
                                OfType(Of ProjektPosition).ToList
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return objResult

    End Function

    ''' <summary>
    ''' An empty clause and no parameter dictionary select every row, restricted only to the
    ''' filtered columns.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ProjektPosition)

      Dim objResults As List(Of ProjektPosition) = GetList("", Nothing, prefstrErrMsg)
      Return objResults

    End Function

    ''' <summary>
    ''' Returns Nothing only when building the clause throws here; an error inside GetList instead
    ''' returns an empty list with the message set, so the message is the dependable failure signal.
    ''' An empty or Nothing project number also matches rows whose PrjNr is NULL.
    ''' </summary>
    Public Function GetListByPrjNr(ByVal pstrPrjNr As String,
                                   ByRef prefstrErrMsg As String) As List(Of ProjektPosition)

      prefstrErrMsg = ""
      Try
        Dim strAddSQL As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & _
                                  If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("PrjNr", pstrPrjNr)

        Dim objResults As List(Of ProjektPosition) = GetList(strAddSQL, dicParams, prefstrErrMsg)
        Return objResults
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return Nothing
      End Try

    End Function

    ''' <summary>
    ''' Like GetListByPrjNr with an added Variante condition, where Variante 0 also accepts NULL;
    ''' for ("P1", 2) only rows with PrjNr P1 and Variante 2 are returned.
    ''' </summary>
    Public Function GetListByPrjNrVariante(ByVal pstrPrjNr As String,
                                   ByVal pintVariante As Integer,
                                   ByRef prefstrErrMsg As String) As List(Of ProjektPosition)

      prefstrErrMsg = ""
      Try
        Dim strAddSQL As String = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & _
                                  If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & _
                     If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("PrjNr", pstrPrjNr)
        dicParams.Add("Variante", pintVariante)

        Dim objResults As List(Of ProjektPosition) = GetList(strAddSQL, dicParams, prefstrErrMsg)
        Return objResults
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return Nothing
      End Try

    End Function

    ''' <summary>
    ''' Writes only the filtered columns, leaving the rest to whatever the database assigns by
    ''' default. The new RecordNr is not read back, so pEntity.RecordNr keeps its previous value
    ''' after the insert.
    ''' </summary>
    Public Sub Insert(ByVal pEntity As ProjektPosition,
                      ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""
      Try
        ' Parameters and columns are both derived from PropertiesFilter at this moment, so they
        ' agree as long as the filter is not changed between these two lines.
        Dim strSQL As String = SQLInsertString
        Dim dicCols As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

        '  RecordNr entfernen, weil Autoincrement
        dicCols.Remove("RecordNr")

        DA.DBNonQuery(DBName, strSQL, dicCols)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

    End Sub

    ''' <summary>
    ''' Sets only the filtered columns of the row whose RecordNr equals pEntity.RecordNr. The key is
    ''' read from the entity directly, so it must be filled even when the filter leaves RecordNr
    ''' out; a RecordNr that matches no row updates nothing without an error message.
    ''' </summary>
    Public Sub Update(ByVal pEntity As ProjektPosition,
                      ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""
      Try
        Dim strSQL As String = SQLUpdateString
        ' Appending to the local string leaves the cached update statement without a where clause
        ' for the next call.
        strSQL &= " where [RecordNr] = @RecordNr"

        '  Parameter dictionary erstellen
        Dim dicCols As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
        '  RecordNr entfernen, weil im where-clause
        dicCols.Remove("RecordNr")
        Dim dicParams As Dictionary(Of String, Object)
        dicParams = New Dictionary(Of String, Object)
        ' The set values are copied first and the key added afterwards, giving a fresh dictionary
        ' with each column parameter plus exactly one RecordNr entry.
        dicCols.ToList.ForEach(Sub(kvp) dicParams.Add(kvp.Key, kvp.Value))
        dicParams.Add("RecordNr", pEntity.RecordNr)

        '  Update durchführen
        DA.DBNonQuery(DBName, strSQL, dicParams)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

    End Sub

#End Region 'Methods

  End Class
End Namespace
