' Maps BuchungenLieferanten entities onto a table of the OP database, reading and inserting rows
' through the DataAccess object passed to the constructor. A shared dictionary from property name
' to column name drives all SQL text. The select, insert and update statements are built on first
' use, cached per instance, and limited to the names in PropertiesFilter when that collection is
' not empty. Any change to the filter clears the caches, so the next access rebuilds them. Queries
' run through the private GetList, which appends a condition to the select text and lets
' DataAccess turn each row into an entity through CreateEntityFromDataReader.
Imports System.Collections.ObjectModel

Namespace Classes
''' <summary>
''' "BuchungenLieferanten"-Repository
''' </summary>
Public Class BuchungenLieferantenRepository
    ''' <summary>
    ''' Dataaccess-Objekt
    ''' </summary>
    Private _DA As Common.VB.Classes.DataAccess

    ''' <summary>
    ''' Dataaccess-Objekt
    ''' </summary>  
    Private ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            ' Only the constructor assigns this field. Every table-name lookup, select and
            ' non-query in the class goes through it.
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Prop: Filter (befüllen, um nur die gewünschten Properties zu laden, Standard=ALLE)
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="pDA">Dataaccess-Objekt</param>
    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess)
        ' The DataAccess object is kept as given. The class itself does not check it against
        ' Nothing, so a missing object only surfaces when the first SQL text or query needs it.
        _DA = pDA

        ' Removing the handler before adding it keeps at most one subscription. On the freshly
        ' created collection the removal finds nothing to detach.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        ' From here on, every add, remove or clear on PropertiesFilter empties the three cached
        ' SQL strings.
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub


    ''' <summary>
    ''' Shared by all instances and filled on first access of DBColumnMapping. Each instance's
    ''' filter only selects from it and never changes it.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Gibt das Mapping der Entity-Proprty auf die Datenbank-Spalte zurück
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' Lazy build: the dictionary is created and filled once, and later calls return the
            ' same object.
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    ' Each key is an entity property name and also the SQL parameter name and the
                    ' column-alias suffix. Each value is the table column name, and in every pair
                    ' here both are identical. A new entry also needs matching lines in
                    ' CreateEntityFromDataReader and CreateParamsDictFromEntity, or the column is
                    ' queried but never read or bound.
                    .Add("BuchungsNr", "BuchungsNr")
                    .Add("LieferantNr", "LieferantNr")
                    .Add("LieferantName", "LieferantName")
                    .Add("LieferantStraße", "LieferantStraße")
                    .Add("LieferantNKZ", "LieferantNKZ")
                    .Add("LieferantPLZ", "LieferantPLZ")
                    .Add("LieferantOrt", "LieferantOrt")
                    .Add("RechnungsNr", "RechnungsNr")
                    .Add("Betrag", "Betrag")
                    .Add("MWST", "MWST")
                    .Add("Datum", "Datum")
                    .Add("Fälligkeit", "Fälligkeit")
                    .Add("SkontoZeit", "SkontoZeit")
                    .Add("Skonto", "Skonto")
                    .Add("Buchungsart", "Buchungsart")
                    .Add("Bank", "Bank")
                    .Add("BuchungsNrBezug", "BuchungsNrBezug")
                    .Add("Datevkonto", "Datevkonto")
                    .Add("ProjektNr", "ProjektNr")
                    .Add("Bemerkung", "Bemerkung")
                    .Add("ZahlungsArt", "ZahlungsArt")
                    .Add("DatevSkontoKonto", "DatevSkontoKonto")
                    .Add("MandatID", "MandatID")
                    .Add("MandatDatum", "MandatDatum")
                    .Add("Datevkonto2", "Datevkonto2")
                    .Add("DatevSkontoKonto2", "DatevSkontoKonto2")
                    .Add("Dokument", "Dokument")
                    .Add("StatusRechnung", "StatusRechnung")
                    .Add("BenutzerNummer", "BenutzerNummer")
                    .Add("BearbeitetWer", "BearbeitetWer")
                    .Add("BearbeitetWann", "BearbeitetWann")
                    .Add("AngelegtWer", "AngelegtWer")
                    .Add("AngelegtWann", "AngelegtWann")
                    .Add("ArchivDMSGUID", "ArchivDMSGUID")
                    .Add("StatusExportRechnung", "StatusExportRechnung")
                End With
            End If

            ' Callers get the live dictionary, not a copy.
            Return _DBColumnMapping
        End Get
    End Property



    ''' <summary>
    ''' Name der DB
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property DBName As String
        Get
            ' Used both as the database key for every DataAccess call and as the prefix source for
            ' TableAlias.
            Return "OP"
        End Get
    End Property

    ''' <summary>
    ''' SQL-Insert-String
    ''' </summary>
    ''' <returns></returns>
    Private _SQLInsertString As String = ""
    ''' <summary>
    ''' Produces one parameterised insert over the filtered columns. The parameter names match the
    ''' keys that CreateParamsDictFromEntity puts into its dictionary.
    ''' </summary>
    Private ReadOnly Property SQLInsertString As String
        Get
            ' An empty cache means either first use or a filter change since the last build.
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim sbInsert As New Text.StringBuilder
                Dim dicSelFld As New Dictionary(Of String, String)

                For Each itmKeyValuePair As KeyValuePair(Of String, String) In DBColumnMapping
                    ' An empty filter selects every mapped property. Filter entries that are not
                    ' keys of DBColumnMapping are simply never matched.
                    If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(itmKeyValuePair.Key)) Then
                        dicSelFld.Add(itmKeyValuePair.Key, itmKeyValuePair.Value)
                    End If
                Next
                ' Keys and Values of one Dictionary enumerate in the same order, so the i-th
                ' column lines up with the i-th parameter.
                Dim listDBColumns As List(Of String) = dicSelFld.Values.ToList
                Dim listParams As List(Of String) = dicSelFld.Keys.ToList

                sbInsert.Append("insert into " & DA.GetTableName(DBName, TableName))
                ' For a filter of {"Betrag","Datum"} this appends " ([Betrag], [Datum])". Brackets
                ' keep names such as LieferantStraße usable as identifiers.
                sbInsert.Append(" ([" & String.Join("], [", listDBColumns) & "])")
                ' The same example gives " values (@Betrag, @Datum)", with the parameter names
                ' taken from the property-name keys.
                sbInsert.Append(" values (@" & String.Join(", @", listParams) & ")")

                _SQLInsertString = sbInsert.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' SQL-Select-String
    ''' </summary>
    ''' <returns></returns>
    Private _SQLSelectString As String = ""
    ''' <summary>
    ''' The select text carries no condition. GetList appends the where or order part supplied by
    ''' each caller.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
        Get
            ' Rebuilt after a filter change, so a narrower filter also narrows which entity
            ' properties later reads fill.
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim sbSelect As New Text.StringBuilder
                Dim dicSelFld As New Dictionary(Of String, String)

                For Each itmKeyValuePair As KeyValuePair(Of String, String) In DBColumnMapping
                    ' Same filter rule as the insert and update builders, so all three statements
                    ' cover the same columns.
                    If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(itmKeyValuePair.Key)) Then
                        dicSelFld.Add(itmKeyValuePair.Key, itmKeyValuePair.Value)
                    End If
                Next

                sbSelect.Append("select ")
                For Each itmKeyValuePair As KeyValuePair(Of String, String) In dicSelFld
                    ' Each column is qualified by the alias and renamed with the alias as prefix.
                    ' For Betrag this adds "OPBuchungenLieferanten.[Betrag] as
                    ' [OPBuchungenLieferantenBetrag], ". CreateEntityFromDataReader looks columns
                    ' up by exactly that prefixed name.
                    sbSelect.Append(TableAlias & ".[" & itmKeyValuePair.Value & "] as [" & TableAlias & itmKeyValuePair.Key & "], ")
                Next
                ' Cuts the ", " left after the last column.
                sbSelect.Remove(sbSelect.Length - 2, 2)
                ' The alias declared here is what the qualified column names above and the
                ' callers' where clauses refer to.
                sbSelect.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                _SQLSelectString = sbSelect.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    ''' <summary>
    ''' SQL-Update-String
    ''' </summary>
    ''' <returns></returns>
    Private _SQLUpdateString As String = ""
    ''' <summary>
    ''' Builds a set list over the filtered columns, with each column assigned the parameter named
    ''' after its property.
    ''' </summary>
    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim sbUpdate As New Text.StringBuilder
                Dim dicSelFld As New Dictionary(Of String, String)

                For Each itmKeyValuePair As KeyValuePair(Of String, String) In DBColumnMapping
                    If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(itmKeyValuePair.Key)) Then
                        dicSelFld.Add(itmKeyValuePair.Key, itmKeyValuePair.Value)
                    End If
                Next

                sbUpdate.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each itmKeyValuePair As KeyValuePair(Of String, String) In dicSelFld
                    ' For Skonto this appends "[Skonto]=@Skonto, ", the same naming
                    ' CreateParamsDictFromEntity uses for its keys.
                    sbUpdate.Append("[" & itmKeyValuePair.Value & "]=@" & itmKeyValuePair.Key & ", ")
                Next
                ' Drops the trailing ", ". No condition is appended here; the string ends after
                ' the last assignment.
                sbUpdate.Remove(sbUpdate.Length - 2, 2)
                _SQLUpdateString = sbUpdate.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Tabellen-Alias zur Vermeidung von Spalten-Mehrdeutigkeiten
    ''' </summary>
    ''' <returns></returns>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Left returns the whole string when it is shorter than six characters. "OP" &
            ' "BuchungenLieferanten" gives "OPBuchungenLieferanten", which serves both as the
            ' table alias and as the result-column prefix.
            Return Left(DBName, 6) & TableName
        End Get
    End Property

    ''' <summary>
    ''' Name der Tabelle
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property TableName As String
        Get
            ' Passed with DBName to DataAccess.GetTableName for the name used in the from, insert
            ' and update clauses.
            Return "BuchungenLieferanten"
        End Get
    End Property

    ''' <summary>
    ''' SQL-Strings zurücksetzen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        ' Clearing to String.Empty makes each property's IsNullOrEmpty check rebuild its text on
        ' next access.
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub


    ''' <summary>
    ''' Liest eine Entity aus dem DataReader
    ''' </summary>
    ''' <param name="pDataReader">DataReader-Objekt</param>
    ''' <returns></returns>
    Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As BuchungenLieferanten
        ' Collects the result-set column names once per row so each property can be found by name,
        ' independent of column order.
        Dim lstFields As List(Of String) = (From intField As Integer In Enumerable.Range(0, pDataReader.FieldCount)
                                         Select pDataReader.GetName(intField)).ToList

        Dim lngIndex As Integer
        Dim rEntity As New BuchungenLieferanten

        With rEntity
            ' The pattern for every property: look up the alias-prefixed name, and if it is
            ' missing (IndexOf returns -1, e.g. because the filter left the column out), keep the
            ' entity's default value.
            lngIndex = lstFields.IndexOf(TableAlias & "BuchungsNr")
            ' Value conversion is left to the shared DataAccess helpers. The helper chosen (CInt,
            ' CStr, CDbl, CDate) must match the property type.
            If lngIndex >= 0 Then .BuchungsNr = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "LieferantNr")
            If lngIndex >= 0 Then .LieferantNr = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "LieferantName")
            If lngIndex >= 0 Then .LieferantName = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "LieferantStraße")
            If lngIndex >= 0 Then .LieferantStraße = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "LieferantNKZ")
            If lngIndex >= 0 Then .LieferantNKZ = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "LieferantPLZ")
            If lngIndex >= 0 Then .LieferantPLZ = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "LieferantOrt")
            If lngIndex >= 0 Then .LieferantOrt = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "RechnungsNr")
            If lngIndex >= 0 Then .RechnungsNr = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Betrag")
            ' Monetary amounts and rates (Betrag, MWST, Skonto) are read as Double.
            If lngIndex >= 0 Then .Betrag = Common.VB.Classes.DataAccess.CDbl(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "MWST")
            If lngIndex >= 0 Then .MWST = Common.VB.Classes.DataAccess.CDbl(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Datum")
            If lngIndex >= 0 Then .Datum = Common.VB.Classes.DataAccess.CDate(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Fälligkeit")
            If lngIndex >= 0 Then .Fälligkeit = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "SkontoZeit")
            If lngIndex >= 0 Then .SkontoZeit = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Skonto")
            If lngIndex >= 0 Then .Skonto = Common.VB.Classes.DataAccess.CDbl(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Buchungsart")
            If lngIndex >= 0 Then .Buchungsart = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Bank")
            If lngIndex >= 0 Then .Bank = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "BuchungsNrBezug")
            If lngIndex >= 0 Then .BuchungsNrBezug = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Datevkonto")
            If lngIndex >= 0 Then .Datevkonto = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "ProjektNr")
            If lngIndex >= 0 Then .ProjektNr = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Bemerkung")
            If lngIndex >= 0 Then .Bemerkung = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "ZahlungsArt")
            If lngIndex >= 0 Then .ZahlungsArt = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "DatevSkontoKonto")
            If lngIndex >= 0 Then .DatevSkontoKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "MandatID")
            If lngIndex >= 0 Then .MandatID = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "MandatDatum")
            If lngIndex >= 0 Then .MandatDatum = Common.VB.Classes.DataAccess.CDate(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Datevkonto2")
            If lngIndex >= 0 Then .Datevkonto2 = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "DatevSkontoKonto2")
            If lngIndex >= 0 Then .DatevSkontoKonto2 = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "Dokument")
            If lngIndex >= 0 Then .Dokument = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "StatusRechnung")
            If lngIndex >= 0 Then .StatusRechnung = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "BenutzerNummer")
            If lngIndex >= 0 Then .BenutzerNummer = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "BearbeitetWer")
            If lngIndex >= 0 Then .BearbeitetWer = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "BearbeitetWann")
            If lngIndex >= 0 Then .BearbeitetWann = Common.VB.Classes.DataAccess.CDate(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "AngelegtWer")
            If lngIndex >= 0 Then .AngelegtWer = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "AngelegtWann")
            If lngIndex >= 0 Then .AngelegtWann = Common.VB.Classes.DataAccess.CDate(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "ArchivDMSGUID")
            If lngIndex >= 0 Then .ArchivDMSGUID = Common.VB.Classes.DataAccess.CStr(pDataReader(lngIndex))
            lngIndex = lstFields.IndexOf(TableAlias & "StatusExportRechnung")
            If lngIndex >= 0 Then .StatusExportRechnung = Common.VB.Classes.DataAccess.CInt(pDataReader(lngIndex))
        End With

        ' The entity is returned even if no column matched, in which case all of its properties
        ' keep their defaults.
        Return rEntity
    End Function

    ''' <summary>
    ''' Übergibt die Parameter-Liste für ein Command
    ''' </summary>
    ''' <param name="pEntity">Entity</param>
    ''' <returns></returns>
    Private Function CreateParamsDictFromEntity(pEntity As BuchungenLieferanten) As Dictionary(Of String, Object)
        ' Keys are the property names without "@". They must equal the parameter names in
        ' SQLInsertString, which uses the same keys.
        Dim rDict As New Dictionary(Of String, Object)

        With rDict
            ' Each line repeats the filter test of the SQL builders. The set of parameters
            ' therefore matches the placeholders exactly, both for an empty filter and for a
            ' partial one.
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BuchungsNr")) Then .Add("BuchungsNr", pEntity.BuchungsNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNr")) Then .Add("LieferantNr", pEntity.LieferantNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantName")) Then .Add("LieferantName", pEntity.LieferantName)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantStraße")) Then .Add("LieferantStraße", pEntity.LieferantStraße)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNKZ")) Then .Add("LieferantNKZ", pEntity.LieferantNKZ)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantPLZ")) Then .Add("LieferantPLZ", pEntity.LieferantPLZ)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantOrt")) Then .Add("LieferantOrt", pEntity.LieferantOrt)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsNr")) Then .Add("RechnungsNr", pEntity.RechnungsNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Betrag")) Then .Add("Betrag", pEntity.Betrag)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWST")) Then .Add("MWST", pEntity.MWST)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum")) Then .Add("Datum", pEntity.Datum)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fälligkeit")) Then .Add("Fälligkeit", pEntity.Fälligkeit)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SkontoZeit")) Then .Add("SkontoZeit", pEntity.SkontoZeit)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Skonto")) Then .Add("Skonto", pEntity.Skonto)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Buchungsart")) Then .Add("Buchungsart", pEntity.Buchungsart)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bank")) Then .Add("Bank", pEntity.Bank)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BuchungsNrBezug")) Then .Add("BuchungsNrBezug", pEntity.BuchungsNrBezug)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datevkonto")) Then .Add("Datevkonto", pEntity.Datevkonto)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektNr")) Then .Add("ProjektNr", pEntity.ProjektNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung")) Then .Add("Bemerkung", pEntity.Bemerkung)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZahlungsArt")) Then .Add("ZahlungsArt", pEntity.ZahlungsArt)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatevSkontoKonto")) Then .Add("DatevSkontoKonto", pEntity.DatevSkontoKonto)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MandatID")) Then .Add("MandatID", pEntity.MandatID)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MandatDatum")) Then .Add("MandatDatum", pEntity.MandatDatum)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datevkonto2")) Then .Add("Datevkonto2", pEntity.Datevkonto2)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatevSkontoKonto2")) Then .Add("DatevSkontoKonto2", pEntity.DatevSkontoKonto2)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dokument")) Then .Add("Dokument", pEntity.Dokument)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StatusRechnung")) Then .Add("StatusRechnung", pEntity.StatusRechnung)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNummer")) Then .Add("BenutzerNummer", pEntity.BenutzerNummer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWer")) Then .Add("BearbeitetWer", pEntity.BearbeitetWer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWann")) Then .Add("BearbeitetWann", pEntity.BearbeitetWann)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer")) Then .Add("AngelegtWer", pEntity.AngelegtWer)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann")) Then .Add("AngelegtWann", pEntity.AngelegtWann)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchivDMSGUID")) Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StatusExportRechnung")) Then .Add("StatusExportRechnung", pEntity.StatusExportRechnung)
        End With

        Return rDict
    End Function

    ''' <summary>
    ''' Holt einen Datensatz aus der DB-Tabelle
    ''' </summary>
    ''' <param name="plngBuchungsNrBezug"></param>
    ''' <param name="prefstrErrMsg">Fehlermeldung (Byref)</param>
    ''' <returns></returns>
    Public Function GetByBuchungsNr(ByVal plngBuchungsNrBezug As Long, ByRef prefstrErrMsg As String) As BuchungenLieferanten
        ' Stays Nothing unless a row is found.
        Dim rEntity As BuchungenLieferanten = Nothing
        ' Cleared first so a caller can test for an empty message after the call.
        prefstrErrMsg = ""

        Try
            ' The column is qualified with TableAlias because the select text declares that alias.
            Dim strAddSQL As String = "where (" & TableAlias & ".[BuchungsNr]=@BuchungsNr)"
            Dim dicParams As New Dictionary(Of String, Object)
            ' The Long argument is bound to the parameter named BuchungsNr, so the match is
            ' against the BuchungsNr column.
            dicParams.Add("BuchungsNr", plngBuchungsNrBezug)
            ' GetList returns an empty list when no row matches or the query fails. Then Nothing is
            ' returned, and GetList's message tells a failure from no match. When several rows
            ' match, only the first is used.
            Dim lstEntities As List(Of BuchungenLieferanten) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then rEntity = lstEntities(0)
        Catch ex As Exception
            ' Catches exceptions raised outside GetList. GetList reports its own failures through
            ' the same ByRef message.
            prefstrErrMsg = ex.Message.ToString()
        End Try

        Return rEntity
    End Function

    ''' <summary>
    ''' Gibt eine Liste von Datensätzen zurück
    ''' </summary>
    ''' <param name="pstrAddSQL">SQL für Bedingung und ggf. Sortierung (optional)</param>
    ''' <param name="pdicParams">Dictionary mit Parameter-Name/Wert-Paaren (optional)</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung (Byref)</param>
    ''' <returns></returns>
    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
        ' Starts as an empty list, so a failed query returns an empty list and not Nothing.
        Dim rEntities As New List(Of BuchungenLieferanten)
        ' Reset here, which also overwrites any message the calling method set before.
        prefstrErrMsg = ""

        Try
            ' The space separates the alias from the caller's condition. An empty condition leaves
            ' the select text unrestricted.
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
            ' CreateEntityFromDataReader is passed as the row mapper, so DataAccess calls it once
            ' for each row read.
            Dim lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader)
            ' OfType keeps only the elements that are BuchungenLieferanten.
            rEntities = lstEntities.OfType(Of BuchungenLieferanten)().ToList()
        Catch ex As Exception
            ' On failure the list stays empty and the message comes from ErrorHelper.
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return rEntities
    End Function

    ''' <summary>
    ''' Gibt eine Liste von allen Datensätzen zurück
    ''' </summary>
    ''' <param name="prefstrErrMsg">Fehlermeldung (Byref)</param>
    ''' <returns></returns>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
        ' An empty condition and no parameters return every row of the table, limited only by the
        ' column filter.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Gibt eine Liste von Datensätzen im angegebenen Lieferanten- und Datumsbereich zurück
    ''' </summary>
    ''' <param name="prefstrErrMsg">Fehlermeldung (Byref)</param>
    ''' <returns></returns>
    Public Function GetListByRange(ByVal pstrLieferantNrVon As String, ByVal pstrLieferantNrbis As String,
                                   ByVal pstrDatumVon As String, ByVal pstrDatumBis As String,
                                   ByVal pblnZahlungExportieren As Boolean, ByVal pblnGutschriftenExportieren As Boolean,
                                   ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
        ' Returned empty if building the condition throws; otherwise it is replaced by the result
        ' of GetList.
        Dim rEntities As New List(Of BuchungenLieferanten)
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String

            'Datum und LiferantNr
            strAddSQL = "where (" & TableAlias & ".[LieferantNr]>=@LieferantNrVon AND " & TableAlias & ".[LieferantNr]<=@LieferantNrBis) "
            ' Both ranges include their bounds. A row must fall inside the supplier range and the
            ' date range at once.
            strAddSQL &= "  AND (" & TableAlias & ".[Datum]>=@DatumVon AND " & TableAlias & ".[Datum]<=@DatumBis) "

            'Nach Einstellungen Rechnung/Gutschrift/Zahlung abfragen
            Select Case True
                ' Select Case True runs the first case whose condition is True. The four cases
                ' cover every combination of the two flags, and when both flags are set no
                ' Buchungsart condition is added.
                Case (pblnZahlungExportieren And pblnGutschriftenExportieren) 'alle
                ' Example: Zahlung=False and Gutschriften=True gives "AND (Buchungsart='Rechnung'
                ' or Buchungsart='Gutschrift')", which follows the trailing space of the date
                ' condition.
                Case (Not pblnZahlungExportieren And pblnGutschriftenExportieren) '= Rechnung und Gutschriften
                    strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Gutschrift')"
                ' Payments are included without credit notes. Rechnung is kept in every case.
                Case (pblnZahlungExportieren And Not pblnGutschriftenExportieren) '= Rechungen und Zahlungen
                    strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Zahlung')"
                ' With both flags off, only invoices remain.
                Case (Not pblnZahlungExportieren And Not pblnGutschriftenExportieren) 'Rechnungen
                    strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung')"
            End Select

            Dim dicParams As New Dictionary(Of String, Object)
            ' The bounds are passed on as strings. Comparing them with the column values is left
            ' to the database and DataAccess.
            dicParams.Add("LieferantNrVon", pstrLieferantNrVon)
            dicParams.Add("LieferantNrBis", pstrLieferantNrbis)
            ' The date bounds also go over as strings rather than Date values.
            dicParams.Add("DatumVon", pstrDatumVon)
            dicParams.Add("DatumBis", pstrDatumBis)
            ' On query failure GetList fills prefstrErrMsg and returns an empty list.
            rEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
        Catch ex As Exception
            ' Catches only failures before the GetList call. GetList handles its own exceptions.
            prefstrErrMsg = ex.Message.ToString()
        End Try

        Return rEntities
    End Function

    ''' <summary>
    ''' Gibt alle Lieferanten Rechnungen zu einer Rechnungsnummer zurück.
    ''' </summary>
    ''' <param name="prefstrErrMsg">Fehlermeldung (Byref)</param>
    ''' <returns></returns>
    Public Function GetListByRechNr(ByVal pstrLieferantNr As String, pstrRechNr As String, ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
        ' Returned empty when nothing matches or the query fails.
        Dim rEntities As New List(Of BuchungenLieferanten)
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String
            ' The opening parenthesis closes at the end of the next line, so both equality tests
            ' form a single condition.
            strAddSQL = "where (" & TableAlias & ".[LieferantNr]=@LieferantNr "
            strAddSQL = strAddSQL & "  AND " & TableAlias & ".[RechnungsNr]=@RechnungsNr)"
            Dim dicParams As New Dictionary(Of String, Object)
            ' Both values are bound as parameters. A row must match the supplier number and the
            ' invoice number.
            dicParams.Add("LieferantNr", pstrLieferantNr)
            dicParams.Add("RechnungsNr", pstrRechNr)
            ' All matching rows are returned, not only the first.
            rEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
        Catch ex As Exception
            ' Reports only exceptions raised before GetList runs.
            prefstrErrMsg = ex.Message.ToString()
        End Try

        Return rEntities
    End Function


    ''' <summary>
    ''' Fügt einen neuen Datensatz in die DB-Tabelle ein
    ''' </summary>
    ''' <param name="pEntity">Entity</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung (Byref)</param>
    Public Sub Insert(ByVal pEntity As BuchungenLieferanten, ByRef prefstrErrMsg As String)
        ' An empty message after the call means DBNonQuery raised no exception.
        prefstrErrMsg = ""

        Try
            ' Uses the cached insert text, built from the filter as it is at this moment.
            Dim strSQL As String = SQLInsertString
            ' Built with the same filter as the insert text, so every placeholder has a value and
            ' no extra parameters are sent.
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Only the parameter dictionary goes to DataAccess, so entity values never become part
            ' of the SQL text.
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            ' Failures are not rethrown. The caller has to check prefstrErrMsg to learn the row
            ' was not inserted.
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

End Class

End Namespace
