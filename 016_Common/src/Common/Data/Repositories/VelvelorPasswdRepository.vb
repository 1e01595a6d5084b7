' Reads, inserts, updates and deletes rows of one table through a shared data-access object,
' mapping each row to and from a VelvelorPasswd entity. The shared DBColumnMapping drives the
' cached select, insert and update statements, and each statement is narrowed by the instance's
' PropertiesFilter, where an empty filter means every mapped column. Any change to the filter
' clears the cached statements, so the next use rebuilds them against the new filter. Reads flow
' from a public GetBy… or GetList call into the private GetList, which appends a where clause to
' the select statement and lets CreateEntityFromDataReader turn each row into an entity. Every
' public operation reports failure through a ByRef message string and does not throw; an empty
' message means success.
Namespace Common.Data.Repositories

    ''' <summary>
    ''' Shared members (mapping, names, alias, reader mapping) are the same for every instance,
    ''' while the filter and the three cached statements belong to each instance, so two
    ''' repositories with different filters build different SQL.
    ''' </summary>
    Public Class VelvelorPasswdRepository

        ''' <summary>
        ''' Stays Nothing until DBColumnMapping is first read; that getter fills it once and every
        ''' instance reuses the same dictionary afterwards.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Set only by the constructor from its argument; every database call in this class goes
        ''' through it.
        ''' </summary>
        Private ReadOnly Property DA As Common.Classes.DataAccess
        ''' <summary>
        ''' Names entity properties (mapping keys) that the statements and the parameter dictionary
        ''' should include. Empty means all columns; a non-empty list restricts select, insert and
        ''' update alike, and names not found in the mapping are simply never matched.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' An empty string here means "not built yet"; the getter of the matching property rebuilds
        ''' it, and the filter's change handler resets it to empty.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""

        ''' <summary>
        ''' Maps each entity property name (key) to its column name (value). Keys become SQL
        ''' parameter names and result-column suffixes, values become bracketed column names; here
        ''' every key equals its value, so a parameter is named exactly like its column.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get

                ' Built lazily on first access and then kept for the life of the process, since
                ' the field is shared and never reset.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        ' RecordNr is the row key: select includes it, but insert and update
                        ' remove it from their column lists, and Update uses it only in its where
                        ' clause.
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
                    End With
                End If
                ' Callers get the shared dictionary itself, so any change made through this
                ' reference would affect every later statement built by every instance.
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Passed as the first argument to every data-access call and used, truncated, to form
        ''' TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Velvelor"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' Reuses the cached text until the filter's change handler clears it, so the
                ' filter in effect at the first call after a change decides the column list.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Copies only filtered entries into a local dictionary so that the shared
                        ' mapping itself stays untouched.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' The insert never supplies RecordNr; Insert reads the new row's RecordNr back
                    ' with a separate query after the row is written.
                    dicColumnMapping.Remove("RecordNr")
                    ' Keys and Values of one dictionary enumerate in matching order, so the n-th
                    ' column name always pairs with the n-th parameter name; the order itself
                    ' follows the mapping, not the order of entries in the filter.
                    Dim strColumnNames As List(Of String) = dicColumnMapping.Values.ToList
                    Dim strParameterNames As List(Of String) = dicColumnMapping.Keys.ToList
                    ' The insert uses the plain table name without TableAlias, since no other
                    ' table or column reference in the statement needs one.
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strSQL.Append(" ([" & String.Join("], [", strColumnNames) & "])")
                    ' Parameter names come from the keys with "@" prefixed, which is why
                    ' CreateParamsDictFromEntity must use the same key strings without "@".
                    strSQL.Append(" values (@" & String.Join(", @", strParameterNames) & ")")
                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Builds "select &lt;alias&gt;.[col] as [&lt;alias&gt;&lt;key&gt;], … from &lt;table&gt;
        ''' as &lt;alias&gt;" with no where clause; GetList appends the condition. Each result
        ''' column is renamed to alias plus property name, which is the exact name
        ''' CreateEntityFromDataReader searches for.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' The same filter rule as for insert, but RecordNr is kept here so read
                        ' entities carry their key whenever the filter allows it.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    strSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In dicColumnMapping
                        ' For the Name entry this appends "VelvelPasswd.[Name] as
                        ' [VelvelPasswdName], ", because TableAlias evaluates to "VelvelPasswd".
                        strSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the final ", " left by the loop so the column list ends cleanly before
                    ' " from".
                    strSQL.Remove(strSQL.Length - 2, 2)
                    ' Declares the alias on the table so the where clauses built by the GetBy…
                    ' methods, which prefix columns with TableAlias, resolve against this select.
                    strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New Text.StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is left out of the set list so the key is never rewritten; it is
                    ' still needed as a parameter for the where clause Update adds.
                    dicColumnMapping.Remove("RecordNr")
                    strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicColumnMapping
                        ' For the Tel entry this appends "[Tel]=@Tel, ", so each column is
                        ' assigned from the parameter with the same name as its mapping key.
                        strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Removes the trailing ", " after the last assignment so Update can append "
                    ' where …" directly.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Left returns the first six characters, or the whole string when it is shorter, so
        ''' "Velvelor" gives "Velvel" and "Passwd" stays "Passwd", and the alias is "VelvelPasswd".
        ''' It is used both as the table alias and as the prefix of every result-column name.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) + Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Combined with DBName in GetTableName to get the table reference, and its first six
        ''' characters form the second half of TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Passwd"
            End Get
        End Property

        ''' <summary>
        ''' Fires on any add, remove, replace or clear of PropertiesFilter and empties all three
        ''' cached statements, so a filter change can never leave statements built for the old
        ''' column set paired with a parameter dictionary built for the new one.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' Stores the data-access object and subscribes the cache-clearing handler to this
        ''' instance's own filter collection.
        ''' </summary>
        Public Sub New(pDA As Common.Classes.DataAccess)
            _DA = pDA
            ' Removing first means at most one subscription exists; on a new collection nothing is
            ' attached yet, so the removal has no effect and no exception is raised.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Turns one reader row into an entity by looking up each property's aliased column name
        ''' among the row's columns. A column that is missing, for example because the filter left
        ''' it out of the select, is skipped, and that property keeps the value a new entity starts
        ''' with. Being shared, it does not read PropertiesFilter and relies only on which columns
        ''' the reader actually has.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.VelvelorPasswd
            ' Projects an integer array of length FieldCount by index into the reader's column
            ' names, giving the position list that IndexOf searches. With FieldCount 0 the array
            ' has length zero and the list is empty, so no property is set.
            Dim ListOfColumnNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim intIndex As Integer
            ' Every property not found in the reader stays at whatever the entity's constructor
            ' leaves it.
            Dim Entity As New Entities.VelvelorPasswd
            With Entity
                ' IndexOf matches the whole name exactly, for example "VelvelPasswdRecordNr" as
                ' produced by SQLSelectString; a column named plainly "RecordNr" would not be
                ' found.
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "RecordNr")
                If intIndex >= 0 Then
                    ' RecordNr and Nummer are read as integers, the text fields below through CStr
                    ' and the permission flags through CBool, all via shared helpers of the
                    ' data-access class.
                    .RecordNr = Common.Classes.DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Nummer")
                If intIndex >= 0 Then
                    .Nummer = Common.Classes.DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Passwd")
                If intIndex >= 0 Then
                    ' The Passwd column is read as text like the other contact fields.
                    .Passwd = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Name")
                If intIndex >= 0 Then
                    .Name = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Tel")
                If intIndex >= 0 Then
                    .Tel = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Fax")
                If intIndex >= 0 Then
                    .Fax = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Handy")
                If intIndex >= 0 Then
                    .Handy = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "eMail")
                If intIndex >= 0 Then
                    .eMail = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Homepage")
                If intIndex >= 0 Then
                    .Homepage = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Abteilung1")
                If intIndex >= 0 Then
                    .Abteilung1 = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Abteilung2")
                If intIndex >= 0 Then
                    .Abteilung2 = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Abteilung3")
                If intIndex >= 0 Then
                    .Abteilung3 = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Kurzzeichen")
                If intIndex >= 0 Then
                    .Kurzzeichen = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "FIBUKonto")
                If intIndex >= 0 Then
                    .FIBUKonto = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "SQLUser")
                If intIndex >= 0 Then
                    .SQLUser = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "SQLPasswd")
                If intIndex >= 0 Then
                    .SQLPasswd = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "BenutzEinf")
                If intIndex >= 0 Then
                    ' From here on the permission columns are read through CBool into the entity's
                    ' flag properties.
                    .BenutzEinf = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AndereBenutzÄndern")
                If intIndex >= 0 Then
                    .AndereBenutzÄndern = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "FirmaEinf")
                If intIndex >= 0 Then
                    .FirmaEinf = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "FirmaLösch")
                If intIndex >= 0 Then
                    .FirmaLösch = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "KonfigÄndern")
                If intIndex >= 0 Then
                    .KonfigÄndern = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Login")
                If intIndex >= 0 Then
                    .Login = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Lohndaten")
                If intIndex >= 0 Then
                    .Lohndaten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ArtLeistÄndern")
                If intIndex >= 0 Then
                    .ArtLeistÄndern = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufFirmendaten")
                If intIndex >= 0 Then
                    .AufrufFirmendaten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufKunden")
                If intIndex >= 0 Then
                    .AufrufKunden = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufLieferanten")
                If intIndex >= 0 Then
                    .AufrufLieferanten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufArchitekten")
                If intIndex >= 0 Then
                    .AufrufArchitekten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufInteressenten")
                If intIndex >= 0 Then
                    .AufrufInteressenten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufAdressen")
                If intIndex >= 0 Then
                    .AufrufAdressen = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufArtikel")
                If intIndex >= 0 Then
                    .AufrufArtikel = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufLeistungen")
                If intIndex >= 0 Then
                    .AufrufLeistungen = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufLV")
                If intIndex >= 0 Then
                    .AufrufLV = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufSVSatz")
                If intIndex >= 0 Then
                    .AufrufSVSatz = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufStammdaten")
                If intIndex >= 0 Then
                    .AufrufStammdaten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufProjekt")
                If intIndex >= 0 Then
                    .AufrufProjekt = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufReparatur")
                If intIndex >= 0 Then
                    .AufrufReparatur = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufNachkalk")
                If intIndex >= 0 Then
                    .AufrufNachkalk = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufStatistik")
                If intIndex >= 0 Then
                    .AufrufStatistik = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufLager")
                If intIndex >= 0 Then
                    .AufrufLager = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufInventur")
                If intIndex >= 0 Then
                    .AufrufInventur = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufBestellung")
                If intIndex >= 0 Then
                    .AufrufBestellung = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufText")
                If intIndex >= 0 Then
                    .AufrufText = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufPlaner")
                If intIndex >= 0 Then
                    .AufrufPlaner = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufABI")
                If intIndex >= 0 Then
                    .AufrufABI = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufOP")
                If intIndex >= 0 Then
                    .AufrufOP = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufCAD")
                If intIndex >= 0 Then
                    .AufrufCAD = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufTätigkeiten")
                If intIndex >= 0 Then
                    .AufrufTätigkeiten = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufKonfiguration")
                If intIndex >= 0 Then
                    .AufrufKonfiguration = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufMitarbeiter")
                If intIndex >= 0 Then
                    .AufrufMitarbeiter = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufMitarbeiterEinsehen")
                If intIndex >= 0 Then
                    .AufrufMitarbeiterEinsehen = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufFormulardesigner")
                If intIndex >= 0 Then
                    .AufrufFormulardesigner = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht1")
                If intIndex >= 0 Then
                    .ZusatzRecht1 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht2")
                If intIndex >= 0 Then
                    .ZusatzRecht2 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht3")
                If intIndex >= 0 Then
                    .ZusatzRecht3 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht4")
                If intIndex >= 0 Then
                    .ZusatzRecht4 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht5")
                If intIndex >= 0 Then
                    .ZusatzRecht5 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht6")
                If intIndex >= 0 Then
                    .ZusatzRecht6 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht7")
                If intIndex >= 0 Then
                    .ZusatzRecht7 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht8")
                If intIndex >= 0 Then
                    .ZusatzRecht8 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht9")
                If intIndex >= 0 Then
                    .ZusatzRecht9 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ZusatzRecht10")
                If intIndex >= 0 Then
                    .ZusatzRecht10 = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AngelegtWer")
                If intIndex >= 0 Then
                    ' AngelegtWer, AngelegtWann, GeändertWer and GeändertWann are all read through
                    ' CStr, so the entity holds the "Wann" values as strings rather than as dates.
                    .AngelegtWer = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AngelegtWann")
                If intIndex >= 0 Then
                    .AngelegtWann = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "GeändertWer")
                If intIndex >= 0 Then
                    .GeändertWer = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "GeändertWann")
                If intIndex >= 0 Then
                    .GeändertWann = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "Projektgruppe")
                If intIndex >= 0 Then
                    .Projektgruppe = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "MareonPN")
                If intIndex >= 0 Then
                    .MareonPN = Common.Classes.DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "TechnischerPlatz")
                If intIndex >= 0 Then
                    ' TechnischerPlatz and the two columns after it are read as flags, unlike the
                    ' text columns just before them.
                    .TechnischerPlatz = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "ArtLeistAusFirmen")
                If intIndex >= 0 Then
                    .ArtLeistAusFirmen = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
                intIndex = ListOfColumnNames.IndexOf(TableAlias & "AufrufChefInfoSystem")
                If intIndex >= 0 Then
                    .AufrufChefInfoSystem = Common.Classes.DataAccess.CBool(pDataReader(intIndex))
                End If
            End With
            ' Returns a new entity for every call; nothing is cached or shared between rows.
            Return Entity
        End Function

        ''' <summary>
        ''' Builds the parameter dictionary for insert and update, keyed exactly like the "@" names
        ''' in the statements, and applies the same filter rule so parameters and statement columns
        ''' line up. Values are taken from the entity as they are; no conversion happens here.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Common.Data.Entities.VelvelorPasswd) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                ' RecordNr is added whenever the filter allows it; Insert and Update both remove
                ' it again, Update only to add it back under its own control.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nummer") Then
                    .Add("Nummer", pEntity.Nummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Passwd") Then
                    .Add("Passwd", pEntity.Passwd)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Name") Then
                    .Add("Name", pEntity.Name)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Tel") Then
                    .Add("Tel", pEntity.Tel)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fax") Then
                    .Add("Fax", pEntity.Fax)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Handy") Then
                    .Add("Handy", pEntity.Handy)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("eMail") Then
                    .Add("eMail", pEntity.eMail)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Homepage") Then
                    .Add("Homepage", pEntity.Homepage)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung1") Then
                    .Add("Abteilung1", pEntity.Abteilung1)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung2") Then
                    .Add("Abteilung2", pEntity.Abteilung2)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Abteilung3") Then
                    .Add("Abteilung3", pEntity.Abteilung3)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Kurzzeichen") Then
                    .Add("Kurzzeichen", pEntity.Kurzzeichen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FIBUKonto") Then
                    .Add("FIBUKonto", pEntity.FIBUKonto)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SQLUser") Then
                    .Add("SQLUser", pEntity.SQLUser)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SQLPasswd") Then
                    .Add("SQLPasswd", pEntity.SQLPasswd)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzEinf") Then
                    .Add("BenutzEinf", pEntity.BenutzEinf)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AndereBenutzÄndern") Then
                    .Add("AndereBenutzÄndern", pEntity.AndereBenutzÄndern)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmaEinf") Then
                    .Add("FirmaEinf", pEntity.FirmaEinf)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FirmaLösch") Then
                    .Add("FirmaLösch", pEntity.FirmaLösch)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KonfigÄndern") Then
                    .Add("KonfigÄndern", pEntity.KonfigÄndern)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Login") Then
                    .Add("Login", pEntity.Login)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Lohndaten") Then
                    .Add("Lohndaten", pEntity.Lohndaten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtLeistÄndern") Then
                    .Add("ArtLeistÄndern", pEntity.ArtLeistÄndern)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufFirmendaten") Then
                    .Add("AufrufFirmendaten", pEntity.AufrufFirmendaten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufKunden") Then
                    .Add("AufrufKunden", pEntity.AufrufKunden)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLieferanten") Then
                    .Add("AufrufLieferanten", pEntity.AufrufLieferanten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufArchitekten") Then
                    .Add("AufrufArchitekten", pEntity.AufrufArchitekten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufInteressenten") Then
                    .Add("AufrufInteressenten", pEntity.AufrufInteressenten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufAdressen") Then
                    .Add("AufrufAdressen", pEntity.AufrufAdressen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufArtikel") Then
                    .Add("AufrufArtikel", pEntity.AufrufArtikel)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLeistungen") Then
                    .Add("AufrufLeistungen", pEntity.AufrufLeistungen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLV") Then
                    .Add("AufrufLV", pEntity.AufrufLV)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufSVSatz") Then
                    .Add("AufrufSVSatz", pEntity.AufrufSVSatz)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufStammdaten") Then
                    .Add("AufrufStammdaten", pEntity.AufrufStammdaten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufProjekt") Then
                    .Add("AufrufProjekt", pEntity.AufrufProjekt)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufReparatur") Then
                    .Add("AufrufReparatur", pEntity.AufrufReparatur)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufNachkalk") Then
                    .Add("AufrufNachkalk", pEntity.AufrufNachkalk)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufStatistik") Then
                    .Add("AufrufStatistik", pEntity.AufrufStatistik)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufLager") Then
                    .Add("AufrufLager", pEntity.AufrufLager)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufInventur") Then
                    .Add("AufrufInventur", pEntity.AufrufInventur)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufBestellung") Then
                    .Add("AufrufBestellung", pEntity.AufrufBestellung)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufText") Then
                    .Add("AufrufText", pEntity.AufrufText)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufPlaner") Then
                    .Add("AufrufPlaner", pEntity.AufrufPlaner)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufABI") Then
                    .Add("AufrufABI", pEntity.AufrufABI)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufOP") Then
                    .Add("AufrufOP", pEntity.AufrufOP)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufCAD") Then
                    .Add("AufrufCAD", pEntity.AufrufCAD)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufTätigkeiten") Then
                    .Add("AufrufTätigkeiten", pEntity.AufrufTätigkeiten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufKonfiguration") Then
                    .Add("AufrufKonfiguration", pEntity.AufrufKonfiguration)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufMitarbeiter") Then
                    .Add("AufrufMitarbeiter", pEntity.AufrufMitarbeiter)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufMitarbeiterEinsehen") Then
                    .Add("AufrufMitarbeiterEinsehen", pEntity.AufrufMitarbeiterEinsehen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufFormulardesigner") Then
                    .Add("AufrufFormulardesigner", pEntity.AufrufFormulardesigner)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht1") Then
                    .Add("ZusatzRecht1", pEntity.ZusatzRecht1)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht2") Then
                    .Add("ZusatzRecht2", pEntity.ZusatzRecht2)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht3") Then
                    .Add("ZusatzRecht3", pEntity.ZusatzRecht3)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht4") Then
                    .Add("ZusatzRecht4", pEntity.ZusatzRecht4)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht5") Then
                    .Add("ZusatzRecht5", pEntity.ZusatzRecht5)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht6") Then
                    .Add("ZusatzRecht6", pEntity.ZusatzRecht6)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht7") Then
                    .Add("ZusatzRecht7", pEntity.ZusatzRecht7)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht8") Then
                    .Add("ZusatzRecht8", pEntity.ZusatzRecht8)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht9") Then
                    .Add("ZusatzRecht9", pEntity.ZusatzRecht9)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZusatzRecht10") Then
                    .Add("ZusatzRecht10", pEntity.ZusatzRecht10)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then
                    .Add("AngelegtWer", pEntity.AngelegtWer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then
                    .Add("AngelegtWann", pEntity.AngelegtWann)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then
                    .Add("GeändertWer", pEntity.GeändertWer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then
                    .Add("GeändertWann", pEntity.GeändertWann)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Projektgruppe") Then
                    .Add("Projektgruppe", pEntity.Projektgruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MareonPN") Then
                    .Add("MareonPN", pEntity.MareonPN)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TechnischerPlatz") Then
                    .Add("TechnischerPlatz", pEntity.TechnischerPlatz)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArtLeistAusFirmen") Then
                    .Add("ArtLeistAusFirmen", pEntity.ArtLeistAusFirmen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AufrufChefInfoSystem") Then
                    .Add("AufrufChefInfoSystem", pEntity.AufrufChefInfoSystem)
                End If
            End With
            ' Key order follows the order of the Add calls, which need not match the order of
            ' columns in the statements, since parameters are matched by name.
            Return dicParams
        End Function

        ''' <summary>
        ''' Deletes the row with the given RecordNr; on any exception the message is written to
        ''' prefstrErrMsg and nothing is rethrown. A RecordNr with no matching row is not reported
        ''' as an error here.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Uses its own statement without alias and ignores PropertiesFilter, since only
                ' the key column is involved.
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                ' The message comes from ErrorHelper.GetErrMsg; callers must check for a non-empty
                ' string to detect failure.
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first entity whose Name matches, or Nothing when there is none or the query
        ''' failed. Several matching rows do not raise an error; only the first returned by the
        ''' query is used.
        ''' </summary>
        Public Function GetByName(pstrName As String, ByRef prefstrErrMsg As String) As Common.Data.Entities.VelvelorPasswd
            Dim pEntry As Common.Data.Entities.VelvelorPasswd = Nothing
            prefstrErrMsg = ""
            Try
                ' For "X" the clause is "where (VelvelPasswd.[Name] = @Name)"; for Nothing or ""
                ' it becomes "where (VelvelPasswd.[Name] = @Name or VelvelPasswd.[Name] is null)",
                ' so an empty search also finds rows whose Name is null. The opening parenthesis
                ' is always written, and both branches close it.
                Dim strAddSQL As String = "where (" & TableAlias & ".[Name] = @Name" & If(String.IsNullOrEmpty(pstrName), " or " & TableAlias & ".[Name] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Name", pstrName)
                ' GetList catches its own failures, sets prefstrErrMsg and returns an empty list,
                ' so a database error surfaces here as a Nothing result plus a message.
                Dim pList As List(Of Common.Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' Only the first row is taken; the select has no order by clause, so which row
                ' comes first among several matches is up to the database.
                If pList.Count > 0 Then
                    pEntry = pList(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return pEntry
        End Function

        ''' <summary>
        ''' Same pattern as GetByName but on the integer Nummer column.
        ''' </summary>
        Public Function GetByNummer(pintNummer As Integer, ByRef prefstrErrMsg As String) As Common.Data.Entities.VelvelorPasswd
            Dim pEntry As Common.Data.Entities.VelvelorPasswd = Nothing
            prefstrErrMsg = ""
            Try
                ' For an Integer, comparing with Nothing is comparing with 0, so a Nummer of 0
                ' adds "or VelvelPasswd.[Nummer] is null" and also matches rows whose Nummer is
                ' null; any other value, for example 5, gives "where (VelvelPasswd.[Nummer] =
                ' @Nummer)".
                Dim strAddSQL As String = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(pintNummer = Nothing, " or " & TableAlias & ".[Nummer] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Nummer", pintNummer)
                Dim pList As List(Of Common.Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If pList.Count > 0 Then
                    pEntry = pList(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return pEntry
        End Function

        ''' <summary>
        ''' Same pattern as GetByName, matching on the Passwd column; the comparison is done by the
        ''' database on the stored value.
        ''' </summary>
        Public Function GetByPasswd(pstrPasswd As String, ByRef prefstrErrMsg As String) As Common.Data.Entities.VelvelorPasswd
            Dim pEntry As Common.Data.Entities.VelvelorPasswd = Nothing
            prefstrErrMsg = ""
            Try
                ' A null or empty argument also matches rows whose Passwd is null, the same rule
                ' as for Name.
                Dim strAddSQL As String = "where (" & TableAlias & ".[Passwd] = @Passwd" & If(String.IsNullOrEmpty(pstrPasswd), " or " & TableAlias & ".[Passwd] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Passwd", pstrPasswd)
                Dim pList As List(Of Common.Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If pList.Count > 0 Then
                    pEntry = pList(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return pEntry
        End Function

        ''' <summary>
        ''' Looks up a single row by its key and returns Nothing when no row has that RecordNr.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Common.Data.Entities.VelvelorPasswd
            Dim pEntry As Common.Data.Entities.VelvelorPasswd = Nothing
            prefstrErrMsg = ""
            Try
                ' Unlike the other lookups there is no "is null" branch, so a RecordNr of 0 only
                ' matches a row whose RecordNr is actually 0.
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Dim pList As List(Of Common.Data.Entities.VelvelorPasswd) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If pList.Count > 0 Then
                    pEntry = pList(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return pEntry
        End Function

        ''' <summary>
        ''' Runs the cached select with the given extra SQL appended and maps each row through
        ''' CreateEntityFromDataReader. It never returns Nothing: on failure it returns an empty
        ''' list and writes the message into prefstrErrMsg.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Common.Data.Entities.VelvelorPasswd)
            Dim rc As New List(Of Common.Data.Entities.VelvelorPasswd)
            ' Clearing the message first means a successful call always leaves it empty, even when
            ' a caller passes in an old message.
            prefstrErrMsg = ""
            Try
                ' The extra text is appended after one space, so pstrAddSQL must start with a
                ' complete clause such as "where …"; an empty string leaves only a trailing space.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' The reader mapping is handed over as a delegate, so the data-access layer
                ' controls opening and iterating the reader; OfType keeps only items that are
                ' VelvelorPasswd instances before building the list.
                Dim ary As List(Of Common.Data.Entities.VelvelorPasswd) = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Common.Data.Entities.VelvelorPasswd).ToList
                rc = ary
            Catch ex As Exception
                ' The list stays the empty one created at the start, since rc is replaced only
                ' after DBSelect and the conversion both succeed.
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return rc
        End Function

        ''' <summary>
        ''' Returns every row of the table, narrowed in columns, not in rows, by PropertiesFilter.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Common.Data.Entities.VelvelorPasswd)
            ' No where clause and no parameters are passed, so the plain select runs over the
            ' whole table.
            Dim aryAddress As List(Of Common.Data.Entities.VelvelorPasswd) = GetList("", Nothing, prefstrErrMsg)
            Return aryAddress
        End Function

        ''' <summary>
        ''' Writes a new row from the entity and then sets the entity's RecordNr from the database.
        ''' On failure the message is set and RecordNr is left as it was, or as set by an earlier
        ''' successful step.
        ''' </summary>
        Public Sub Insert(pEntity As Common.Data.Entities.VelvelorPasswd, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim dicParams As Dictionary(Of String, Object)
                ' The statement and the parameter dictionary are both built from the current
                ' filter, so their column sets match.
                strSQL = SQLInsertString
                dicParams = CreateParamsDictFromEntity(pEntity)
                ' The insert statement has no @RecordNr, so the key is dropped from the parameters
                ' to match it.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)
                ' Reads the key back by searching for the inserted Nummer; as in GetByNummer, a
                ' Nummer of 0 also matches rows whose Nummer is null. The result is whatever
                ' single value the scalar query returns for that match.
                strSQL = "select RecordNr from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias & " where (" & TableAlias & ".[Nummer] = @Nummer" & If(pEntity.Nummer = Nothing, " or " & TableAlias & ".[Nummer] is null)", ")")
                ' The dictionary is reused for the second query, so it is emptied first to leave
                ' only @Nummer.
                dicParams.Clear()
                dicParams.Add("Nummer", pEntity.Nummer)
                ' The scalar result is converted with the data-access class's CInt helper before
                ' being stored back on the caller's entity.
                pEntity.RecordNr = Common.Classes.DataAccess.CInt(DA.DBScalar(DBName, strSQL, dicParams))
            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes the filtered, non-key columns of the entity to the row identified by its
        ''' RecordNr; a RecordNr that matches no row changes nothing and is not reported here.
        ''' </summary>
        Public Sub Update(pEntity As Common.Data.Entities.VelvelorPasswd, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String
                Dim dicParams As Dictionary(Of String, Object)
                Dim dicSet As Dictionary(Of String, Object)
                strSQL = SQLUpdateString
                ' Appends the key condition to the cached set clause on a local copy, so the
                ' cached statement itself stays without a where clause.
                strSQL = strSQL & " where [RecordNr] = @RecordNr"
                dicParams = CreateParamsDictFromEntity(pEntity)
                ' Removing RecordNr and adding it back later means the key is present exactly once
                ' whether or not the filter lists it; a plain Add when the filter already included
                ' it would fail on the duplicate key.
                dicParams.Remove("RecordNr")
                dicSet = New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp) dicSet.Add(kvp.Key, kvp.Value))
                ' The key always comes from the entity, independent of PropertiesFilter, so even a
                ' filter without "RecordNr" still targets the right row.
                dicSet.Add("RecordNr", pEntity.RecordNr)
                ' Parameters are matched by name, so the set list's @keys and the final @RecordNr
                ' are all resolved from this one dictionary.
                DA.DBNonQuery(DBName, strSQL, dicSet)
            Catch ex As Exception
                prefstrErrMsg = Common.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class

End Namespace
