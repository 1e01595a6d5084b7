' Reads and writes the working-time configuration rows of one table by building SQL text from a
' shared property-to-column map and running it through a DataAccess instance. The select, insert
' and update statements are built lazily and cached in instance fields. Any change to
' PropertiesFilter clears those caches so that the next call rebuilds them for the reduced column
' set. Writes turn an entity into a named-parameter dictionary whose keys match the statement
' placeholders. Reads turn each result row back into an entity by looking up prefixed column
' aliases. Errors are never thrown to callers; each public method reports them through a ByRef
' message string.
Imports System.Collections.ObjectModel
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
''' <summary>
''' Repository für Entität Arbeitszeitkonfig
''' </summary>
Public Class TeltaLiaCloudArbeitszeitKonfigRepository
#Region "Fields"

    ''' <summary>
    ''' Supplied by the constructor and used for every table-name lookup and every statement
    ''' execution; nothing here checks it for Nothing.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' Holds the mapping keys that should take part in select, insert, update and parameter
    ''' building. An empty collection means all mapped properties take part. Keys that are not in
    ''' DBColumnMapping are ignored.
    ''' </summary>
    Private _PropertiesFilter As New ObservableCollection(Of String)
    ''' <summary>
    ''' Cached statement text. An empty string means "not built yet", so the getters rebuild it on
    ''' next access and the filter handler resets it to empty.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""

#End Region 'Fields

#Region "Properties"

    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' The key is used as the parameter name and the alias suffix, and the value is the database
    ''' column name. All 33 entries currently map a name to itself. The mapping is shared by all
    ''' instances and built on first access, so editing an entry affects every repository instance
    ''' and both the read and write paths.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String) From {
                {"RecordNr", "RecordNr"},
                {"ZeitLock", "ZeitLock"},
                {"GPSTrackingInterval", "GPSTrackingInterval"},
                {"Pause_1", "Pause_1"},
                {"Pause_2", "Pause_2"},
                {"Pause_3", "Pause_3"},
                {"Pause_4", "Pause_4"},
                {"Pause_1_Dauer", "Pause_1_Dauer"},
                {"Pause_2_Dauer", "Pause_2_Dauer"},
                {"Pause_3_Dauer", "Pause_3_Dauer"},
                {"Pause_4_Dauer", "Pause_4_Dauer"},
                {"PauseAuto", "PauseAuto"},
                {"ArbeitszeitSommerMo", "ArbeitszeitSommerMo"},
                {"ArbeitszeitSommerDi", "ArbeitszeitSommerDi"},
                {"ArbeitszeitSommerMi", "ArbeitszeitSommerMi"},
                {"ArbeitszeitSommerDo", "ArbeitszeitSommerDo"},
                {"ArbeitszeitSommerFr", "ArbeitszeitSommerFr"},
                {"ArbeitszeitSommerSa", "ArbeitszeitSommerSa"},
                {"ArbeitszeitWinterMo", "ArbeitszeitWinterMo"},
                {"ArbeitszeitWinterDi", "ArbeitszeitWinterDi"},
                {"ArbeitszeitWinterMi", "ArbeitszeitWinterMi"},
                {"ArbeitszeitWinterDo", "ArbeitszeitWinterDo"},
                {"ArbeitszeitWinterFr", "ArbeitszeitWinterFr"},
                {"ArbeitszeitWinterSa", "ArbeitszeitWinterSa"},
                {"SommerStart", "SommerStart"},
                {"SommerEnde", "SommerEnde"},
                {"AdresseGPS", "AdresseGPS"},
                {"ProjektDelete", "ProjektDelete"},
                {"UeberstundenLohnartNr", "UeberstundenLohnartNr"},
                {"Pause_1_Abwaehlbar", "Pause_1_Abwaehlbar"},
                {"Pause_2_Abwaehlbar", "Pause_2_Abwaehlbar"},
                {"Pause_3_Abwaehlbar", "Pause_3_Abwaehlbar"},
                {"Pause_4_Abwaehlbar", "Pause_4_Abwaehlbar"}
                }
            End If
            ' Also serves as the single place where columns are listed. The three SQL getters
            ' iterate it, so its insertion order becomes the column order in the generated
            ' statements.
            Return _DBColumnMapping
        End Get
    End Property

    Public Shared ReadOnly Property DBName As String
        Get
            Return "XEVDAVEL"
        End Get
    End Property

    ''' <summary>
    ''' Read-only reference, but the collection itself is mutable. Callers add or remove keys on it,
    ''' and each change raises CollectionChanged, which the constructor wires to the cache reset.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim sb As New StringBuilder
                Dim dictcolumns As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    ' An empty filter selects every mapped entry. Otherwise only keys present in
                    ' the filter survive, in mapping order regardless of the order the filter was
                    ' filled.
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dictcolumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is never written by an insert, whether or not it is in the filter.
                ' Insert removes the matching parameter so the parameter set still lines up with
                ' the placeholders.
                dictcolumns.Remove("RecordNr")
                ' Keys and Values of one Dictionary enumerate in the same order, so the n-th
                ' column here pairs with the n-th parameter name below. Example: filter {ZeitLock,
                ' PauseAuto} gives "([ZeitLock], [PauseAuto]) values (@ZeitLock, @PauseAuto)".
                Dim lstcolumns As List(Of String) = dictcolumns.Values.ToList
                Dim lstparams As List(Of String) = dictcolumns.Keys.ToList
                sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                sb.Append(" ([" & String.Join("], [", lstcolumns) & "])")
                sb.Append(" values (@" & String.Join(", @", lstparams) & ")")
                _SQLInsertString = sb.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Builds a select over the filtered columns with no WHERE clause and caches it. Every row of
    ''' the table is returned, and Get keeps only the first.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim sb As New StringBuilder
                Dim dictcolumns As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dictcolumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                sb.Append("select ")
                For Each kvp As KeyValuePair(Of String, String) In dictcolumns
                    ' Each column is aliased as TableAlias plus the mapping key, for example
                    ' "XEVDAVArbeit.[ZeitLock] as [XEVDAVArbeitZeitLock]". This is the exact name
                    ' CreateEntityFromDataReader searches for.
                    sb.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                Next
                ' Drops the trailing ", " left by the loop so the column list ends cleanly before
                ' " from".
                sb.Remove(sb.Length - 2, 2)
                ' The same alias is attached to the table so the "alias.[column]" references above
                ' resolve.
                sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = sb.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim sb As New StringBuilder
                Dim dictcolumns As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dictcolumns.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is excluded from the SET list so an update never changes the row key.
                ' It is used only in the WHERE clause that Update adds.
                dictcolumns.Remove("RecordNr")
                sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvp As KeyValuePair(Of String, String) In dictcolumns
                    sb.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                ' Removes the final ", " after the last assignment; Update's " where ..." is
                ' appended directly after it.
                sb.Remove(sb.Length - 2, 2)
                _SQLUpdateString = sb.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Shared prefix for select aliases and reader lookups: the first six characters of DBName
    ''' joined with the first six of TableName, which gives "XEVDAV" &amp; "Arbeit" = "XEVDAVArbeit"
    ''' for the current values.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Gives "TELTALIA" & "Arbeit" = "TELTALIAArbeit". The select aliases every column as this
            ' prefix plus the mapping key, for example "TELTALIAArbeitPause_1", and
            ' CreateEntityFromDataReader looks columns up by the same prefix. Changing DBName or
            ' TableName changes the alias on both sides together.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    ''' <summary>
    ''' Passed with DBName to DA.GetTableName by every statement, so the physical table name comes
    ''' from DataAccess rather than from this literal alone.
    ''' </summary>
    Public Shared ReadOnly Property TableName As String
        Get
            Return "ArbeitszeitKonfig"
        End Get
    End Property

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' Stores the DataAccess instance and subscribes to filter changes. The filter collection is
    ''' created with the field, so it exists before the handler is attached.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
        ' Removing before adding guarantees the handler is attached exactly once. A second
        ' subscription would only repeat the cache reset, but the pair keeps the count fixed at
        ' one.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

#End Region 'Constructors

#Region "Methods"

    ''' <summary>
    ''' Backing field for DBColumnMapping. Being Shared, it is filled once per application domain by
    ''' the first getter call from any instance.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Empties all three cached statements on any add, remove, replace or clear of
    ''' PropertiesFilter. The getters test for an empty string, so the next statement access
    ''' rebuilds from the new filter. Without this, a changed filter would keep using old column
    ''' lists while CreateParamsDictFromEntity already used the new one.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

    ''' <summary>
    ''' Turns the current row of a reader into an entity. Get passes it to DA.DBSelect via
    ''' AddressOf, and it only expects column names produced by SQLSelectString. Each property is
    ''' set only if a column named TableAlias plus its key exists. Columns left out by
    ''' PropertiesFilter therefore keep the entity's default values instead of causing an error.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As TeltaLiaCloudArbeitszeitKonfig
        ' Collects the reader's column names once so each property lookup is a list search.
        ' List.IndexOf on strings is exact and case-sensitive, so aliases must match TableAlias
        ' plus the key character for character.
        Dim lstreadercolumns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(i) pDataReader.GetName(i)).ToList()
        Dim intColIndex As Integer
        Dim entity As New TeltaLiaCloudArbeitszeitKonfig
        With entity
            ' IndexOf returns -1 when the column is absent, so the ">= 0" guard is what lets
            ' partial selects work. The same pattern repeats for every mapped property below.
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "RecordNr")
            If intColIndex >= 0 Then
                ' Conversion goes through the DataAccess helpers, not the plain VB functions, so
                ' the handling of database nulls and type mismatches is whatever those helpers do.
                .RecordNr = DataAccess.CInt(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ZeitLock")
            If intColIndex >= 0 Then
                .ZeitLock = DataAccess.CBool(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "GPSTrackingInterval")
            If intColIndex >= 0 Then
                .GPSTrackingInterval = DataAccess.CInt(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_1")
            If intColIndex >= 0 Then
                .Pause_1 = DataAccess.CStr(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_2")
            If intColIndex >= 0 Then
                .Pause_2 = DataAccess.CStr(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_3")
            If intColIndex >= 0 Then
                .Pause_3 = DataAccess.CStr(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_4")
            If intColIndex >= 0 Then
                .Pause_4 = DataAccess.CStr(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_1_Dauer")
            If intColIndex >= 0 Then
                .Pause_1_Dauer = DataAccess.CInt(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_2_Dauer")
            If intColIndex >= 0 Then
                .Pause_2_Dauer = DataAccess.CInt(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_3_Dauer")
            If intColIndex >= 0 Then
                .Pause_3_Dauer = DataAccess.CInt(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_4_Dauer")
            If intColIndex >= 0 Then
                .Pause_4_Dauer = DataAccess.CInt(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "PauseAuto")
            If intColIndex >= 0 Then
                .PauseAuto = DataAccess.CBool(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitSommerMo")
            If intColIndex >= 0 Then
                .ArbeitszeitSommerMo = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitSommerDi")
            If intColIndex >= 0 Then
                .ArbeitszeitSommerDi = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitSommerMi")
            If intColIndex >= 0 Then
                .ArbeitszeitSommerMi = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitSommerDo")
            If intColIndex >= 0 Then
                .ArbeitszeitSommerDo = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitSommerFr")
            If intColIndex >= 0 Then
                .ArbeitszeitSommerFr = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitSommerSa")
            If intColIndex >= 0 Then
                .ArbeitszeitSommerSa = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitWinterMo")
            If intColIndex >= 0 Then
                .ArbeitszeitWinterMo = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitWinterDi")
            If intColIndex >= 0 Then
                .ArbeitszeitWinterDi = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitWinterMi")
            If intColIndex >= 0 Then
                .ArbeitszeitWinterMi = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitWinterDo")
            If intColIndex >= 0 Then
                .ArbeitszeitWinterDo = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitWinterFr")
            If intColIndex >= 0 Then
                .ArbeitszeitWinterFr = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ArbeitszeitWinterSa")
            If intColIndex >= 0 Then
                .ArbeitszeitWinterSa = DataAccess.CDbl(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "SommerStart")
            If intColIndex >= 0 Then
                ' SommerStart and SommerEnde are read as dates. Working-hour fields above are read
                ' as Double, pause lengths as Integer, pause names as String, and flags as
                ' Boolean.
                .SommerStart = DataAccess.CDate(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "SommerEnde")
            If intColIndex >= 0 Then
                .SommerEnde = DataAccess.CDate(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "AdresseGPS")
            If intColIndex >= 0 Then
                .AdresseGPS = DataAccess.CStr(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "ProjektDelete")
            If intColIndex >= 0 Then
                .ProjektDelete = DataAccess.CBool(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "UeberstundenLohnartNr")
            If intColIndex >= 0 Then
                .UeberstundenLohnartNr = DataAccess.CStr(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_1_Abwaehlbar")
            If intColIndex >= 0 Then
                .Pause_1_Abwaehlbar = DataAccess.CBool(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_2_Abwaehlbar")
            If intColIndex >= 0 Then
                .Pause_2_Abwaehlbar = DataAccess.CBool(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_3_Abwaehlbar")
            If intColIndex >= 0 Then
                .Pause_3_Abwaehlbar = DataAccess.CBool(pDataReader(intColIndex))
            End If
            intColIndex = lstreadercolumns.IndexOf(TableAlias & "Pause_4_Abwaehlbar")
            If intColIndex >= 0 Then
                .Pause_4_Abwaehlbar = DataAccess.CBool(pDataReader(intColIndex))
            End If
        End With
        ' Any property without a matching column keeps its value from the parameterless
        ' constructor.
        Return entity
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As TeltaLiaCloudArbeitszeitKonfig) As Dictionary(Of String, Object)
        Dim dictparams As New Dictionary(Of String, Object)
        With dictparams
            ' Keys here must stay identical to the DBColumnMapping keys, because the placeholders
            ' are generated from those keys. A property added to the mapping also needs a line
            ' here and a lookup in CreateEntityFromDataReader.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZeitLock") Then .Add("ZeitLock", pEntity.ZeitLock)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GPSTrackingInterval") Then .Add("GPSTrackingInterval", pEntity.GPSTrackingInterval)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_1") Then .Add("Pause_1", pEntity.Pause_1)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_2") Then .Add("Pause_2", pEntity.Pause_2)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_3") Then .Add("Pause_3", pEntity.Pause_3)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_4") Then .Add("Pause_4", pEntity.Pause_4)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_1_Dauer") Then .Add("Pause_1_Dauer", pEntity.Pause_1_Dauer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_2_Dauer") Then .Add("Pause_2_Dauer", pEntity.Pause_2_Dauer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_3_Dauer") Then .Add("Pause_3_Dauer", pEntity.Pause_3_Dauer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_4_Dauer") Then .Add("Pause_4_Dauer", pEntity.Pause_4_Dauer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PauseAuto") Then .Add("PauseAuto", pEntity.PauseAuto)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitSommerMo") Then .Add("ArbeitszeitSommerMo", pEntity.ArbeitszeitSommerMo)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitSommerDi") Then .Add("ArbeitszeitSommerDi", pEntity.ArbeitszeitSommerDi)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitSommerMi") Then .Add("ArbeitszeitSommerMi", pEntity.ArbeitszeitSommerMi)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitSommerDo") Then .Add("ArbeitszeitSommerDo", pEntity.ArbeitszeitSommerDo)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitSommerFr") Then .Add("ArbeitszeitSommerFr", pEntity.ArbeitszeitSommerFr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitSommerSa") Then .Add("ArbeitszeitSommerSa", pEntity.ArbeitszeitSommerSa)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWinterMo") Then .Add("ArbeitszeitWinterMo", pEntity.ArbeitszeitWinterMo)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWinterDi") Then .Add("ArbeitszeitWinterDi", pEntity.ArbeitszeitWinterDi)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWinterMi") Then .Add("ArbeitszeitWinterMi", pEntity.ArbeitszeitWinterMi)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWinterDo") Then .Add("ArbeitszeitWinterDo", pEntity.ArbeitszeitWinterDo)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWinterFr") Then .Add("ArbeitszeitWinterFr", pEntity.ArbeitszeitWinterFr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitszeitWinterSa") Then .Add("ArbeitszeitWinterSa", pEntity.ArbeitszeitWinterSa)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SommerStart") Then .Add("SommerStart", pEntity.SommerStart)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SommerEnde") Then .Add("SommerEnde", pEntity.SommerEnde)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AdresseGPS") Then .Add("AdresseGPS", pEntity.AdresseGPS)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektDelete") Then .Add("ProjektDelete", pEntity.ProjektDelete)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("UeberstundenLohnartNr") Then .Add("UeberstundenLohnartNr", pEntity.UeberstundenLohnartNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_1_Abwaehlbar") Then .Add("Pause_1_Abwaehlbar", pEntity.Pause_1_Abwaehlbar)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_2_Abwaehlbar") Then .Add("Pause_2_Abwaehlbar", pEntity.Pause_2_Abwaehlbar)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_3_Abwaehlbar") Then .Add("Pause_3_Abwaehlbar", pEntity.Pause_3_Abwaehlbar)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Pause_4_Abwaehlbar") Then .Add("Pause_4_Abwaehlbar", pEntity.Pause_4_Abwaehlbar)
        End With
        Return dictparams
    End Function

    ''' <summary>
    ''' Löschen
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Delete ignores PropertiesFilter and the cached strings. It always removes by
            ' RecordNr with a parameterised key, and deleting a RecordNr that does not exist
            ' simply affects no rows.
            Dim strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim dictparams As New Dictionary(Of String, Object) From {{"RecordNr", pintRecordNr}}
            DA.DBNonQuery(DBName, strSQL, dictparams)
        Catch ex As Exception
            ' Failures are turned into text for the caller instead of being thrown. Because the
            ' message is reset to "" first, an empty prefstrErrMsg means the call completed.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Holen
    ''' </summary>
    Public Function [Get](ByRef prefstrErrMsg As String) As TeltaLiaCloudArbeitszeitKonfig
        ' Cleared first so a stale message from an earlier call on the same variable cannot be
        ' mistaken for a new failure.
        prefstrErrMsg = ""
        Dim entity As TeltaLiaCloudArbeitszeitKonfig
        Try
            Dim strSQL = SQLSelectString
            ' OfType keeps only entity instances from whatever DBSelect returns. FirstOrDefault
            ' then yields Nothing when the table has no rows, so callers must handle Nothing on
            ' success.
            entity = DA.DBSelect(DBName, strSQL, Nothing, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of TeltaLiaCloudArbeitszeitKonfig).ToList.FirstOrDefault
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            ' On failure a fresh default entity is returned rather than Nothing. The error text,
            ' not a Nothing result, is how callers detect the failure.
            entity = New TeltaLiaCloudArbeitszeitKonfig
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Einfügen
    ''' </summary>
    Public Sub Insert(pEntity As TeltaLiaCloudArbeitszeitKonfig, ByRef prefstrErrMsg As String)
        ' Insert writes only the filtered, non-key columns. The statement and parameters both come
        ' from the same filter, so they stay in step.
        prefstrErrMsg = ""
        Try
            Dim strSql = SQLInsertString
            Dim dictparams = CreateParamsDictFromEntity(pEntity)
            ' Needed because SQLInsertString has no @RecordNr placeholder. Dictionary.Remove
            ' simply returns False if the filter had already excluded RecordNr.
            dictparams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSql, dictparams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Updaten
    ''' </summary>
    Public Sub Update(pEntity As TeltaLiaCloudArbeitszeitKonfig, ByRef prefstrErrMsg As String)
        ' Update writes the filtered non-key columns of the row whose RecordNr equals
        ' pEntity.RecordNr.
        prefstrErrMsg = ""
        Try
            Dim strSql = SQLUpdateString
            ' Appended per call rather than cached, so the cached SET text stays reusable. Without
            ' it the update would touch every row of the table.
            strSql &= " where [RecordNr] = @RecordNr"
            Dim dictparams = CreateParamsDictFromEntity(pEntity)
            ' Removing first guarantees the later Add of RecordNr cannot throw on a duplicate key
            ' when the filter already contained RecordNr.
            dictparams.Remove("RecordNr")
            Dim dictparams2 As New Dictionary(Of String, Object)
            dictparams.ToList.ForEach(Sub(kvp) dictparams2.Add(kvp.Key, kvp.Value))
            ' RecordNr is always supplied for the WHERE clause, even if PropertiesFilter excludes
            ' it. Example: filter {PauseAuto} sends @PauseAuto followed by @RecordNr.
            dictparams2.Add("RecordNr", pEntity.RecordNr)
            DA.DBNonQuery(DBName, strSql, dictparams2)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

#End Region 'Methods

End Class
End Namespace
