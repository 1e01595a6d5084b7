' Maps rows of one database table to VelvelorPasswd entities and back, using the shared
' property-to-column dictionary as the single source for the select, insert and update statement
' texts. PropertiesFilter narrows every statement and every parameter set to a chosen subset of
' properties, and an empty filter means all mapped columns. The three statement texts are built
' lazily and cached per instance. Any change to the filter empties those caches, so the next call
' rebuilds them with the new subset. Reads go through the private GetList, which runs the select
' with columns named by TableAlias plus the property name, and CreateEntityFromDataReader finds
' each column by that same name. Every public operation reports failure through a ByRef error
' string, which is set to empty on entry and filled from the caught exception instead of
' rethrowing.
Imports Common.VB.Classes

Namespace Common.VB.Data.Repositories
''' <summary>
''' Instances carry a DataAccess, a filter and the cached statements built for that filter. The
''' mapping, database name, table name, alias and row factory are Shared and are used without an
''' instance.
''' </summary>
Public Class VelvelorPasswdRepository
    ''' <summary>
    ''' Assigned only in the constructor. Every statement is executed, and every table name is
    ''' resolved, through this object.
    ''' </summary>
    Private _DA As Common.VB.Classes.DataAccess
    Private ReadOnly Property DA As Common.VB.Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until the first read of DBColumnMapping, then is shared by all instances. Each
    ''' key is the entity property name and the parameter name, and each value is the database
    ''' column. The builders put the key after @ and into the column alias, and the value inside
    ''' square brackets.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' Lazy initialisation: the dictionary is filled once, and later reads return the same
            ' instance.
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)
                With _DBColumnMapping
                    ' Key and value are identical in every entry, so each generated parameter name
                    ' equals its column name. If a column is renamed, only the value needs to
                    ' change: reads, parameters and the filter all use the key.
                    .Add("RecordNr", "RecordNr")
                    .Add("Nummer", "Nummer")
                    .Add("Passwd", "Passwd")
                    .Add("Name", "Name")
                    .Add("Tel", "Tel")
                    .Add("Fax", "Fax")
                    .Add("Handy", "Handy")
                    .Add("eMail", "eMail")
                    .Add("Homepage", "Homepage")
                    .Add("Abteilung1", "Abteilung1")
                    .Add("Abteilung2", "Abteilung2")
                    .Add("Abteilung3", "Abteilung3")
                    .Add("Kurzzeichen", "Kurzzeichen")
                    .Add("FIBUKonto", "FIBUKonto")
                    .Add("SQLUser", "SQLUser")
                    .Add("SQLPasswd", "SQLPasswd")
                    .Add("BenutzEinf", "BenutzEinf")
                    .Add("AndereBenutzÄndern", "AndereBenutzÄndern")
                    .Add("FirmaEinf", "FirmaEinf")
                    .Add("FirmaLösch", "FirmaLösch")
                    .Add("KonfigÄndern", "KonfigÄndern")
                    .Add("Login", "Login")
                    .Add("Lohndaten", "Lohndaten")
                    .Add("ArtLeistÄndern", "ArtLeistÄndern")
                    .Add("AufrufFirmendaten", "AufrufFirmendaten")
                    .Add("AufrufKunden", "AufrufKunden")
                    .Add("AufrufLieferanten", "AufrufLieferanten")
                    .Add("AufrufArchitekten", "AufrufArchitekten")
                    .Add("AufrufInteressenten", "AufrufInteressenten")
                    .Add("AufrufAdressen", "AufrufAdressen")
                    .Add("AufrufArtikel", "AufrufArtikel")
                    .Add("AufrufLeistungen", "AufrufLeistungen")
                    .Add("AufrufLV", "AufrufLV")
                    .Add("AufrufSVSatz", "AufrufSVSatz")
                    .Add("AufrufStammdaten", "AufrufStammdaten")
                    .Add("AufrufProjekt", "AufrufProjekt")
                    .Add("AufrufReparatur", "AufrufReparatur")
                    .Add("AufrufNachkalk", "AufrufNachkalk")
                    .Add("AufrufStatistik", "AufrufStatistik")
                    .Add("AufrufLager", "AufrufLager")
                    .Add("AufrufInventur", "AufrufInventur")
                    .Add("AufrufBestellung", "AufrufBestellung")
                    .Add("AufrufText", "AufrufText")
                    .Add("AufrufPlaner", "AufrufPlaner")
                    .Add("AufrufABI", "AufrufABI")
                    .Add("AufrufOP", "AufrufOP")
                    .Add("AufrufCAD", "AufrufCAD")
                    .Add("AufrufTätigkeiten", "AufrufTätigkeiten")
                    .Add("AufrufKonfiguration", "AufrufKonfiguration")
                    .Add("AufrufMitarbeiter", "AufrufMitarbeiter")
                    .Add("AufrufMitarbeiterEinsehen", "AufrufMitarbeiterEinsehen")
                    .Add("AufrufFormulardesigner", "AufrufFormulardesigner")
                    .Add("ZusatzRecht1", "ZusatzRecht1")
                    .Add("ZusatzRecht2", "ZusatzRecht2")
                    .Add("ZusatzRecht3", "ZusatzRecht3")
                    .Add("ZusatzRecht4", "ZusatzRecht4")
                    .Add("ZusatzRecht5", "ZusatzRecht5")
                    .Add("ZusatzRecht6", "ZusatzRecht6")
                    .Add("ZusatzRecht7", "ZusatzRecht7")
                    .Add("ZusatzRecht8", "ZusatzRecht8")
                    .Add("ZusatzRecht9", "ZusatzRecht9")
                    .Add("ZusatzRecht10", "ZusatzRecht10")
                    .Add("AngelegtWer", "AngelegtWer")
                    .Add("AngelegtWann", "AngelegtWann")
                    .Add("GeändertWer", "GeändertWer")
                    .Add("GeändertWann", "GeändertWann")
                    .Add("Projektgruppe", "Projektgruppe")
                    .Add("MareonPN", "MareonPN")
                    .Add("TechnischerPlatz", "TechnischerPlatz")
                    .Add("ArtLeistAusFirmen", "ArtLeistAusFirmen")
                    .Add("AufrufChefInfoSystem", "AufrufChefInfoSystem")
                    .Add("AufrufGoBD", "AufrufGoBD")
                    .Add("AufrufWinArchivDMS", "AufrufWinArchivDMS")
                    .Add("AufrufWinArchivDMSMitarbeiter", "AufrufWinArchivDMSMitarbeiter")
                    .Add("MitarbeiterNr", "MitarbeiterNr")
                End With
            End If
            Return _DBColumnMapping
        End Get
    End Property

    ''' <summary>
    ''' Passed to DataAccess with every statement and table-name lookup. Its first six characters
    ''' begin TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            Return "Velvelor"
        End Get
    End Property

    ''' <summary>
    ''' Names of properties that the statements and parameter sets should cover. An empty collection
    ''' selects every mapped column. Names that are not keys of DBColumnMapping add nothing, and the
    ''' comparison is case-sensitive, as Contains on strings uses ordinary equality.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

    ''' <summary>
    ''' Cache of the insert text for the current filter. The empty string means it has not been
    ''' built yet.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private ReadOnly Property SQLInsertString As String
        Get
            ' Rebuilds only when the cache is empty. The CollectionChanged handler returns it to
            ' that state.
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim strSQL As New System.Text.StringBuilder
                Dim dicColumnMapping As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    ' Copies the mapping entries selected by the filter into a local dictionary.
                    ' The shared mapping itself is never altered.
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dicColumnMapping.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is assigned by the database, so it is neither a column nor a parameter
                ' of the insert. Remove does nothing when the filter has already left it out.
                dicColumnMapping.Remove("RecordNr") ' Autofield
                ' Keys and Values of one Dictionary enumerate in corresponding order, so the i-th
                ' column lines up with the i-th @parameter.
                Dim lstDBColumnNames = dicColumnMapping.Values.ToList
                Dim lstParamNames = dicColumnMapping.Keys.ToList
                ' For the filter {"Name","Tel"} the result is: insert into <table from
                ' GetTableName> ([Name], [Tel]) values (@Name, @Tel).
                strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                strSQL.Append(" ([" & String.Join("], [", lstDBColumnNames) & "])")
                strSQL.Append(" values (@" & String.Join(", @", lstParamNames) & ")")
                _SQLInsertString = strSQL.ToString
            End If
            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Cache of the select text for the current filter; it is built and invalidated the same way as
    ''' the insert cache.
    ''' </summary>
    Private _SQLSelectString As String = ""
    Private ReadOnly Property SQLSelectString As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim strSQL As New System.Text.StringBuilder
                Dim dicColumnMapping As New Dictionary(Of String, String)
                ' Uses the same filter test as the insert builder, but keeps RecordNr, so the key
                ' is read back whenever the filter is empty or names it.
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dicColumnMapping.Add(kvp.Key, kvp.Value)
                    End If
                Next
                strSQL.Append("select ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumnMapping
                    ' Each column is selected as the alias plus the property name, for example
                    ' VelvelPasswd.[Name] as [VelvelPasswdName]. CreateEntityFromDataReader looks
                    ' columns up by exactly these names, so the two must change together.
                    strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                Next
                ' Strips the comma and space left after the last column.
                strSQL.Remove(strSQL.Length - 2, 2)
                ' Callers append their own where clause after this text. That clause must refer to
                ' columns through the same alias, since the table is named only by it.
                strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = strSQL.ToString
            End If
            Return _SQLSelectString
        End Get
    End Property

    ''' <summary>
    ''' Cache of the update's set list for the current filter. The where clause is not part of it.
    ''' </summary>
    Private _SQLUpdateString As String = ""
    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim strSQL As New System.Text.StringBuilder
                Dim dicColumnMapping As New Dictionary(Of String, String)
                For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                        dicColumnMapping.Add(kvp.Key, kvp.Value)
                    End If
                Next
                ' RecordNr is not a settable column. It reappears only in the where clause that
                ' Update appends.
                dicColumnMapping.Remove("RecordNr") ' Autofield
                ' For the filter {"Name","Tel"} the text is: update <table> set [Name]=@Name,
                ' [Tel]=@Tel. It ends there, and Update adds the row condition.
                strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each kvp As KeyValuePair(Of String, String) In dicColumnMapping
                    strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                Next
                ' Strips the trailing comma and space after the last assignment.
                strSQL.Remove(strSQL.Length - 2, 2)
                _SQLUpdateString = strSQL.ToString
            End If
            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Left returns at most six characters, so with the shown names the alias is Velvel plus
    ''' Passwd, giving VelvelPasswd. It is Shared because the Shared row factory needs it as well as
    ''' the instance builders.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    ''' <summary>
    ''' Also passed to DA.GetTableName, and its first six characters end TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property TableName As String
        Get
            Return "Passwd"
        End Get
    End Property
    ''' <summary>
    ''' Runs on every add, remove, replace, move or clear of PropertiesFilter. Emptying all three
    ''' caches makes the next access rebuild them. Without this, a statement built for an older
    ''' filter would be paired with parameters built from the new one.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub
    ''' <summary>
    ''' The instance is usable right away. Its filter starts empty, so all columns are used until
    ''' names are added.
    ''' </summary>
    Public Sub New(pDA As Common.VB.Classes.DataAccess)
        _DA = pDA
        ' Removing before adding keeps a single subscription. On a fresh instance, the removal
        ' finds nothing and does nothing.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Shared, so that GetList can pass it to DA.DBSelect as a delegate that is called per row. Any
    ''' column missing from the row leaves that property at the value a new entity already has.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Data.Entities.VelvelorPasswd
        ' Collects the reader's column names in ordinal order by projecting an array of FieldCount
        ' placeholder elements through GetName(index). With FieldCount 0 the array, and so the
        ' list, is empty.
        Dim lstColumnNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
        Dim mIndex As Integer
        Dim result As Data.Entities.VelvelorPasswd = New Data.Entities.VelvelorPasswd
        With result
            ' IndexOf returns -1 for a name that is absent, and the guard then skips the property.
            ' This is how a select narrowed by the filter still maps onto a full entity. RecordNr
            ' and Nummer use CInt.
            mIndex = lstColumnNames.IndexOf(TableAlias & "RecordNr") : If mIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Nummer") : If mIndex >= 0 Then .Nummer = DataAccess.CInt(pDataReader(mIndex))
            ' The text columns from here through SQLPasswd are converted with DataAccess.CStr.
            mIndex = lstColumnNames.IndexOf(TableAlias & "Passwd") : If mIndex >= 0 Then .Passwd = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Name") : If mIndex >= 0 Then .Name = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Tel") : If mIndex >= 0 Then .Tel = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Fax") : If mIndex >= 0 Then .Fax = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Handy") : If mIndex >= 0 Then .Handy = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "eMail") : If mIndex >= 0 Then .eMail = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Homepage") : If mIndex >= 0 Then .Homepage = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Abteilung1") : If mIndex >= 0 Then .Abteilung1 = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Abteilung2") : If mIndex >= 0 Then .Abteilung2 = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Abteilung3") : If mIndex >= 0 Then .Abteilung3 = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Kurzzeichen") : If mIndex >= 0 Then .Kurzzeichen = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "FIBUKonto") : If mIndex >= 0 Then .FIBUKonto = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "SQLUser") : If mIndex >= 0 Then .SQLUser = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "SQLPasswd") : If mIndex >= 0 Then .SQLPasswd = DataAccess.CStr(pDataReader(mIndex))
            ' The columns from BenutzEinf through ZusatzRecht10 are converted with
            ' DataAccess.CBool.
            mIndex = lstColumnNames.IndexOf(TableAlias & "BenutzEinf") : If mIndex >= 0 Then .BenutzEinf = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AndereBenutzÄndern") : If mIndex >= 0 Then .AndereBenutzÄndern = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "FirmaEinf") : If mIndex >= 0 Then .FirmaEinf = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "FirmaLösch") : If mIndex >= 0 Then .FirmaLösch = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "KonfigÄndern") : If mIndex >= 0 Then .KonfigÄndern = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Login") : If mIndex >= 0 Then .Login = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Lohndaten") : If mIndex >= 0 Then .Lohndaten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ArtLeistÄndern") : If mIndex >= 0 Then .ArtLeistÄndern = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufFirmendaten") : If mIndex >= 0 Then .AufrufFirmendaten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufKunden") : If mIndex >= 0 Then .AufrufKunden = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufLieferanten") : If mIndex >= 0 Then .AufrufLieferanten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufArchitekten") : If mIndex >= 0 Then .AufrufArchitekten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufInteressenten") : If mIndex >= 0 Then .AufrufInteressenten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufAdressen") : If mIndex >= 0 Then .AufrufAdressen = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufArtikel") : If mIndex >= 0 Then .AufrufArtikel = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufLeistungen") : If mIndex >= 0 Then .AufrufLeistungen = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufLV") : If mIndex >= 0 Then .AufrufLV = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufSVSatz") : If mIndex >= 0 Then .AufrufSVSatz = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufStammdaten") : If mIndex >= 0 Then .AufrufStammdaten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufProjekt") : If mIndex >= 0 Then .AufrufProjekt = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufReparatur") : If mIndex >= 0 Then .AufrufReparatur = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufNachkalk") : If mIndex >= 0 Then .AufrufNachkalk = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufStatistik") : If mIndex >= 0 Then .AufrufStatistik = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufLager") : If mIndex >= 0 Then .AufrufLager = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufInventur") : If mIndex >= 0 Then .AufrufInventur = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufBestellung") : If mIndex >= 0 Then .AufrufBestellung = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufText") : If mIndex >= 0 Then .AufrufText = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufPlaner") : If mIndex >= 0 Then .AufrufPlaner = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufABI") : If mIndex >= 0 Then .AufrufABI = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufOP") : If mIndex >= 0 Then .AufrufOP = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufCAD") : If mIndex >= 0 Then .AufrufCAD = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufTätigkeiten") : If mIndex >= 0 Then .AufrufTätigkeiten = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufKonfiguration") : If mIndex >= 0 Then .AufrufKonfiguration = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufMitarbeiter") : If mIndex >= 0 Then .AufrufMitarbeiter = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufMitarbeiterEinsehen") : If mIndex >= 0 Then .AufrufMitarbeiterEinsehen = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufFormulardesigner") : If mIndex >= 0 Then .AufrufFormulardesigner = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht1") : If mIndex >= 0 Then .ZusatzRecht1 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht2") : If mIndex >= 0 Then .ZusatzRecht2 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht3") : If mIndex >= 0 Then .ZusatzRecht3 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht4") : If mIndex >= 0 Then .ZusatzRecht4 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht5") : If mIndex >= 0 Then .ZusatzRecht5 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht6") : If mIndex >= 0 Then .ZusatzRecht6 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht7") : If mIndex >= 0 Then .ZusatzRecht7 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht8") : If mIndex >= 0 Then .ZusatzRecht8 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht9") : If mIndex >= 0 Then .ZusatzRecht9 = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ZusatzRecht10") : If mIndex >= 0 Then .ZusatzRecht10 = DataAccess.CBool(pDataReader(mIndex))
            ' AngelegtWann and GeändertWann are read as strings through CStr, not as date values.
            mIndex = lstColumnNames.IndexOf(TableAlias & "AngelegtWer") : If mIndex >= 0 Then .AngelegtWer = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AngelegtWann") : If mIndex >= 0 Then .AngelegtWann = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "GeändertWer") : If mIndex >= 0 Then .GeändertWer = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "GeändertWann") : If mIndex >= 0 Then .GeändertWann = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "Projektgruppe") : If mIndex >= 0 Then .Projektgruppe = DataAccess.CStr(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "MareonPN") : If mIndex >= 0 Then .MareonPN = DataAccess.CStr(pDataReader(mIndex))
            ' TechnischerPlatz is converted with CBool, although the columns just before it are
            ' strings.
            mIndex = lstColumnNames.IndexOf(TableAlias & "TechnischerPlatz") : If mIndex >= 0 Then .TechnischerPlatz = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "ArtLeistAusFirmen") : If mIndex >= 0 Then .ArtLeistAusFirmen = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufChefInfoSystem") : If mIndex >= 0 Then .AufrufChefInfoSystem = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufGoBD") : If mIndex >= 0 Then .AufrufGoBD = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufWinArchivDMS") : If mIndex >= 0 Then .AufrufWinArchivDMS = DataAccess.CBool(pDataReader(mIndex))
            mIndex = lstColumnNames.IndexOf(TableAlias & "AufrufWinArchivDMSMitarbeiter") : If mIndex >= 0 Then .AufrufWinArchivDMSMitarbeiter = DataAccess.CBool(pDataReader(mIndex))
            ' MitarbeiterNr is read as a string, unlike Nummer.
            mIndex = lstColumnNames.IndexOf(TableAlias & "MitarbeiterNr") : If mIndex >= 0 Then .MitarbeiterNr = DataAccess.CStr(pDataReader(mIndex))
        End With
        Return result
    End Function

    Private Function CreateParamsDictFromEntity(pEntity As Data.Entities.VelvelorPasswd) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)
        With result
            ' These lines are written per property rather than driven by DBColumnMapping. A new
            ' mapping entry therefore also needs a line here and a line in
            ' CreateEntityFromDataReader, or the statement gets a placeholder with no value.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nummer") Then .Add("Nummer", pEntity.Nummer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Passwd") Then .Add("Passwd", pEntity.Passwd)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name") Then .Add("Name", pEntity.Name)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Tel") Then .Add("Tel", pEntity.Tel)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fax") Then .Add("Fax", pEntity.Fax)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Handy") Then .Add("Handy", pEntity.Handy)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("eMail") Then .Add("eMail", pEntity.eMail)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Homepage") Then .Add("Homepage", pEntity.Homepage)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung1") Then .Add("Abteilung1", pEntity.Abteilung1)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung2") Then .Add("Abteilung2", pEntity.Abteilung2)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung3") Then .Add("Abteilung3", pEntity.Abteilung3)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kurzzeichen") Then .Add("Kurzzeichen", pEntity.Kurzzeichen)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FIBUKonto") Then .Add("FIBUKonto", pEntity.FIBUKonto)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SQLUser") Then .Add("SQLUser", pEntity.SQLUser)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SQLPasswd") Then .Add("SQLPasswd", pEntity.SQLPasswd)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzEinf") Then .Add("BenutzEinf", pEntity.BenutzEinf)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AndereBenutzÄndern") Then .Add("AndereBenutzÄndern", pEntity.AndereBenutzÄndern)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmaEinf") Then .Add("FirmaEinf", pEntity.FirmaEinf)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmaLösch") Then .Add("FirmaLösch", pEntity.FirmaLösch)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KonfigÄndern") Then .Add("KonfigÄndern", pEntity.KonfigÄndern)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Login") Then .Add("Login", pEntity.Login)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohndaten") Then .Add("Lohndaten", pEntity.Lohndaten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtLeistÄndern") Then .Add("ArtLeistÄndern", pEntity.ArtLeistÄndern)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufFirmendaten") Then .Add("AufrufFirmendaten", pEntity.AufrufFirmendaten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufKunden") Then .Add("AufrufKunden", pEntity.AufrufKunden)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLieferanten") Then .Add("AufrufLieferanten", pEntity.AufrufLieferanten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufArchitekten") Then .Add("AufrufArchitekten", pEntity.AufrufArchitekten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufInteressenten") Then .Add("AufrufInteressenten", pEntity.AufrufInteressenten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufAdressen") Then .Add("AufrufAdressen", pEntity.AufrufAdressen)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufArtikel") Then .Add("AufrufArtikel", pEntity.AufrufArtikel)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLeistungen") Then .Add("AufrufLeistungen", pEntity.AufrufLeistungen)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLV") Then .Add("AufrufLV", pEntity.AufrufLV)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufSVSatz") Then .Add("AufrufSVSatz", pEntity.AufrufSVSatz)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufStammdaten") Then .Add("AufrufStammdaten", pEntity.AufrufStammdaten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufProjekt") Then .Add("AufrufProjekt", pEntity.AufrufProjekt)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufReparatur") Then .Add("AufrufReparatur", pEntity.AufrufReparatur)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufNachkalk") Then .Add("AufrufNachkalk", pEntity.AufrufNachkalk)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufStatistik") Then .Add("AufrufStatistik", pEntity.AufrufStatistik)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLager") Then .Add("AufrufLager", pEntity.AufrufLager)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufInventur") Then .Add("AufrufInventur", pEntity.AufrufInventur)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufBestellung") Then .Add("AufrufBestellung", pEntity.AufrufBestellung)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufText") Then .Add("AufrufText", pEntity.AufrufText)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufPlaner") Then .Add("AufrufPlaner", pEntity.AufrufPlaner)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufABI") Then .Add("AufrufABI", pEntity.AufrufABI)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufOP") Then .Add("AufrufOP", pEntity.AufrufOP)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufCAD") Then .Add("AufrufCAD", pEntity.AufrufCAD)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufTätigkeiten") Then .Add("AufrufTätigkeiten", pEntity.AufrufTätigkeiten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufKonfiguration") Then .Add("AufrufKonfiguration", pEntity.AufrufKonfiguration)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufMitarbeiter") Then .Add("AufrufMitarbeiter", pEntity.AufrufMitarbeiter)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufMitarbeiterEinsehen") Then .Add("AufrufMitarbeiterEinsehen", pEntity.AufrufMitarbeiterEinsehen)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufFormulardesigner") Then .Add("AufrufFormulardesigner", pEntity.AufrufFormulardesigner)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht1") Then .Add("ZusatzRecht1", pEntity.ZusatzRecht1)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht2") Then .Add("ZusatzRecht2", pEntity.ZusatzRecht2)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht3") Then .Add("ZusatzRecht3", pEntity.ZusatzRecht3)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht4") Then .Add("ZusatzRecht4", pEntity.ZusatzRecht4)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht5") Then .Add("ZusatzRecht5", pEntity.ZusatzRecht5)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht6") Then .Add("ZusatzRecht6", pEntity.ZusatzRecht6)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht7") Then .Add("ZusatzRecht7", pEntity.ZusatzRecht7)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht8") Then .Add("ZusatzRecht8", pEntity.ZusatzRecht8)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht9") Then .Add("ZusatzRecht9", pEntity.ZusatzRecht9)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht10") Then .Add("ZusatzRecht10", pEntity.ZusatzRecht10)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then .Add("GeändertWer", pEntity.GeändertWer)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then .Add("GeändertWann", pEntity.GeändertWann)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projektgruppe") Then .Add("Projektgruppe", pEntity.Projektgruppe)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonPN") Then .Add("MareonPN", pEntity.MareonPN)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TechnischerPlatz") Then .Add("TechnischerPlatz", pEntity.TechnischerPlatz)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtLeistAusFirmen") Then .Add("ArtLeistAusFirmen", pEntity.ArtLeistAusFirmen)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufChefInfoSystem") Then .Add("AufrufChefInfoSystem", pEntity.AufrufChefInfoSystem)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufGoBD") Then .Add("AufrufGoBD", pEntity.AufrufGoBD)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufWinArchivDMS") Then .Add("AufrufWinArchivDMS", pEntity.AufrufWinArchivDMS)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufWinArchivDMSMitarbeiter") Then .Add("AufrufWinArchivDMSMitarbeiter", pEntity.AufrufWinArchivDMSMitarbeiter)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MitarbeiterNr") Then .Add("MitarbeiterNr", pEntity.MitarbeiterNr)
        End With
        Return result
    End Function

    ''' <summary>
    ''' Deletes the row with the given RecordNr. The result of DBNonQuery is not examined, so
    ''' prefstrErrMsg stays empty unless an exception is thrown, even if no row matched.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Names the table without TableAlias, so the condition uses the bare column name.
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) &
                " where [RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            ' ErrorHelper turns the exception into the message text. Callers test prefstrErrMsg
            ' for a non-empty value instead of catching.
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first entity whose Name matches, or Nothing when no row matches or the query
    ''' failed.
    ''' </summary>
    Public Function GetByName(pstrName As String, ByRef prefstrErrMsg As String) As Data.Entities.VelvelorPasswd
        Dim result As Data.Entities.VelvelorPasswd = Nothing
        prefstrErrMsg = ""
        Try
            ' For an empty or null name, rows with a null Name also match: where
            ' (VelvelPasswd.[Name] = @Name or VelvelPasswd.[Name] is null). For any other name,
            ' only the equality stays inside the parentheses.
            Dim strAddSQL As String = "where (" & TableAlias & ".[Name] = @Name" & If(String.IsNullOrEmpty(pstrName), " or " & TableAlias & ".[Name] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("Name", pstrName)
            ' GetList writes its own error into prefstrErrMsg and returns an empty list rather
            ' than throwing. A failed query therefore leaves result as Nothing with the message
            ' set.
            Dim lst As List(Of Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            ' Only the first row is used. The select has no order by, so which of several matching
            ' rows comes first is left to the database.
            If lst.Count > 0 Then
                result = lst(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same flow as GetByName, keyed on the integer Nummer.
    ''' </summary>
    Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Data.Entities.VelvelorPasswd
        Dim result As Data.Entities.VelvelorPasswd = Nothing
        prefstrErrMsg = ""
        Try
            ' Zero also matches rows where Nummer is null. For 0 the clause is where
            ' (VelvelPasswd.[Nummer] = @Nummer or VelvelPasswd.[Nummer] is null). For 5 it is
            ' where (VelvelPasswd.[Nummer] = @Nummer).
            Dim strAddSQL As String = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("Nummer", pintNummer)
            Dim lst As List(Of Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lst.Count > 0 Then
                result = lst(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same flow as GetByName, keyed on the Passwd column.
    ''' </summary>
    Public Function GetByPasswd(pstrPasswd As String, ByRef prefstrErrMsg As String) As Data.Entities.VelvelorPasswd
        Dim result As Data.Entities.VelvelorPasswd = Nothing
        prefstrErrMsg = ""
        Try
            ' An empty or null argument also matches rows whose Passwd is null. Any other value
            ' needs an exact match of the column.
            Dim strAddSQL As String = "where (" & TableAlias & ".[Passwd] = @Passwd" & If(String.IsNullOrEmpty(pstrPasswd), " or " & TableAlias & ".[Passwd] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("Passwd", pstrPasswd)
            Dim lst As List(Of Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lst.Count > 0 Then
                result = lst(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Same flow as the other lookups, keyed on RecordNr.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Data.Entities.VelvelorPasswd
        Dim result As Data.Entities.VelvelorPasswd = Nothing
        prefstrErrMsg = ""
        Try
            ' No null alternative is added here, so 0 matches only a row whose RecordNr is 0.
            Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            Dim lst As List(Of Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lst.Count > 0 Then
                result = lst(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Runs the cached select followed by the caller's condition and maps each row through
    ''' CreateEntityFromDataReader. On any exception it returns the empty list created on entry,
    ''' together with the message.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Data.Entities.VelvelorPasswd)
        Dim result As List(Of Data.Entities.VelvelorPasswd) = New List(Of Data.Entities.VelvelorPasswd)
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL must refer to columns through TableAlias, because the select names the
            ' table only by that alias.
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
            ' The result of DBSelect is treated as a plain IEnumerable. OfType keeps only
            ' VelvelorPasswd elements and skips Nothing values.
            result = CType(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing), IEnumerable).OfType(Of Data.Entities.VelvelorPasswd).ToList
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Reads every row. The condition is empty and no parameters are passed, so the statement is
    ''' the select text followed by a single space.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Data.Entities.VelvelorPasswd)
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Writes a new row from the filtered properties, then sets pEntity.RecordNr from a lookup by
    ''' Nummer. If the insert throws, the lookup is skipped and RecordNr keeps its earlier value.
    ''' </summary>
    Public Sub Insert(ByVal pEntity As Data.Entities.VelvelorPasswd, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Built from the current filter, so it must match the parameter set created on the
            ' next line.
            Dim strSQL As String = SQLInsertString
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' SQLInsertString has no @RecordNr, so the value is dropped to keep the parameters
            ' equal to the placeholders.
            dicParams.Remove("RecordNr")
            DA.DBNonQuery(DBName, strSQL, dicParams)

            ' The generated key is read back by matching Nummer. For Nummer 0, the clause also
            ' accepts rows with a null Nummer, as in GetByNummer.
            strSQL = "select RecordNr from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias & " where (" & TableAlias & ".[Nummer] = @Nummer" & If(pEntity.Nummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
            ' Reuses the dictionary for the lookup. After clearing it holds only Nummer, the
            ' single placeholder of this query.
            dicParams.Clear()
            dicParams.Add("Nummer", pEntity.Nummer)
            ' The scalar returned by DBScalar is converted with DataAccess.CInt and stored on the
            ' caller's entity.
            pEntity.RecordNr = DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the filtered columns of the row whose RecordNr equals pEntity.RecordNr. The
    ''' result of DBNonQuery is not checked, so a RecordNr that matches no row sets no message
    ''' unless an exception occurs.
    ''' </summary>
    Public Sub Update(ByVal pEntity As Data.Entities.VelvelorPasswd, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try

            Dim strSQL As String = SQLUpdateString
            ' SQLUpdateString has no condition of its own. Appending it here limits the statement
            ' to one row, and without it every row would be overwritten.
            strSQL = strSQL & " where [RecordNr] = @RecordNr"
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' RecordNr is removed and then added back below, so it is present exactly once
            ' whatever the filter says. A filter lacking RecordNr leaves it out of
            ' CreateParamsDictFromEntity, and the condition's @RecordNr would otherwise have no
            ' value.
            dicParams.Remove("RecordNr")
            Dim dicParamsOK As New Dictionary(Of String, Object)
            ' dicParamsOK receives the column parameters in their existing order, and RecordNr is
            ' appended last.
            dicParams.ToList.ForEach(Sub(kvp) dicParamsOK.Add(kvp.Key, kvp.Value))
            dicParamsOK.Add("RecordNr", pEntity.RecordNr)
            DA.DBNonQuery(DBName, strSQL, dicParamsOK)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

End Class
End Namespace
