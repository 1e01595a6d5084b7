' Reads and writes rows of the BuchungenKunden table in the "OP" database as
' Entities.BuchungenKunden objects, building insert, select and update SQL text from one shared
' key-to-column dictionary. The three statements are built on first use and cached per instance.
' PropertiesFilter narrows which columns they contain, and any change to it clears all three
' caches through the CollectionChanged handler wired in the constructor. Reads go through the
' private GetList, which appends a where clause to the select text and hands
' CreateEntityFromDataReader to DA.DBSelect. Writes send a parameter dictionary from
' CreateParamsDictFromEntity whose keys match the @names in the SQL. The data methods catch
' exceptions and return the message through a ByRef string, which is left empty on success.
Namespace Classes.Data.Repositories
    Public Class BuchungenKundenRepository

        ''' <summary>
        ''' Access object supplied to the constructor; it resolves the physical table name and
        ''' executes every statement this class builds.
        ''' </summary>
        Private _DA As Common.VB.Classes.DataAccess
        Private ReadOnly Property DA As Common.VB.Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Shared by all instances and filled on first access. Keys are the names used for SQL
        ''' parameters, select aliases and PropertiesFilter entries; values are the database column
        ''' names. These names must stay in step with the literal names in
        ''' CreateEntityFromDataReader and CreateParamsDictFromEntity, or a column is silently
        ''' skipped on read or its parameter goes missing on write.
        ''' </summary>
        Private Shared _DBColumnMapping As Generic.Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping As Generic.Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Generic.Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("BuchungsNr", "BuchungsNr")
                        .Add("ProjektNr", "ProjektNr")
                        .Add("KundenNr", "KundenNr")
                        .Add("KundenName", "KundenName")
                        .Add("KundenStraße", "KundenStraße")
                        .Add("KundenNKZ", "KundenNKZ")
                        .Add("KundenPLZ", "KundenPLZ")
                        .Add("KundenOrt", "KundenOrt")
                        .Add("RechnungsNr", "RechnungsNr")
                        .Add("Betrag", "Betrag")
                        .Add("MWST", "MWST")
                        .Add("Datum", "Datum")
                        .Add("Fälligkeit", "Fälligkeit")
                        .Add("SkontoZeit", "SkontoZeit")
                        .Add("Skonto", "Skonto")
                        .Add("Mahnstufe", "Mahnstufe")
                        .Add("Mahndatum", "Mahndatum")
                        .Add("Buchungsart", "Buchungsart")
                        .Add("Bank", "Bank")
                        .Add("BuchungsNrBezug", "BuchungsNrBezug")
                        .Add("Ausbuchen", "Ausbuchen")
                        .Add("GrundAusgebucht", "GrundAusgebucht")
                        .Add("RechnungsKZ", "RechnungsKZ")
                        .Add("Paletten", "Paletten")
                        .Add("MandatID", "MandatID")
                        .Add("MandatDatum", "MandatDatum")
                        ' Key and column differ here: the SQL uses @SkontoBezug and the alias
                        ' suffix SkontoBezug, while the column is SkontoBezugAuf and the entity
                        ' property is also SkontoBezugAuf.
                        .Add("SkontoBezug", "SkontoBezugAuf")
                        ' Only the case differs: the key ZBedDatevNr is used for parameters and
                        ' aliases, and the column is ZBedDATEVNr.
                        .Add("ZBedDatevNr", "ZBedDATEVNr")
                        .Add("UStG13bHinweisGedruckt", "UStG13bHinweisGedruckt")
                        .Add("BearbeitetWer", "BearbeitetWer")
                        .Add("BearbeitetWann", "BearbeitetWann")
                        .Add("AngelegtWer", "AngelegtWer")
                        .Add("AngelegtWann", "AngelegtWann")
                        .Add("ArchivDMSGUID", "ArchivDMSGUID")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Passed to every DA call to select the database. Its first six characters also start
        ''' TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "OP"
            End Get
        End Property

        ''' <summary>
        ''' An empty collection means every mapped column is used; otherwise only keys listed here
        ''' are used. Entries must be mapping keys, such as "SkontoBezug" and not "SkontoBezugAuf".
        ''' Entries that match no key are ignored by the SQL builders.
        ''' </summary>
        Private _PropertiesFilter As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)
        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property
        ''' <summary>
        ''' Cached insert text. An empty string marks it as not yet built, which is how the
        ''' CollectionChanged handler forces a rebuild.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sb As New Text.StringBuilder
                    Dim lstColumns As New Generic.Dictionary(Of String, String)
                    For Each map In DBColumnMapping
                        ' The same filter rule appears in the select and update builders and in
                        ' CreateParamsDictFromEntity, so the columns in the SQL and the parameters
                        ' sent always match.
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(map.Key)) Then
                            lstColumns.Add(map.Key, map.Value)
                        End If
                    Next
                    ' Dictionary guarantees that Values and Keys enumerate in the same order, so
                    ' the n-th column lines up with the n-th @parameter. For example, a filter of
                    ' {"Betrag","SkontoBezug"} gives ([Betrag], [SkontoBezugAuf]) values (@Betrag,
                    ' @SkontoBezug).
                    Dim lstDBValues = lstColumns.Values.ToList
                    Dim lstEntityProperties = lstColumns.Keys.ToList

                    sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sb.Append(" ([" & String.Join("], [", lstDBValues) & "])")
                    sb.Append(" values (@" & String.Join(", @", lstEntityProperties) & ")")
                    _SQLInsertString = sb.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property
        ''' <summary>
        ''' Cached select text without a where clause; GetList appends the condition after it.
        ''' </summary>
        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sb As New Text.StringBuilder
                    Dim lstColumns As New Generic.Dictionary(Of String, String)
                    For Each map In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(map.Key)) Then
                            lstColumns.Add(map.Key, map.Value)
                        End If
                    Next

                    sb.Append("select ")
                    For Each map In lstColumns
                        ' Each column is aliased as TableAlias plus key so
                        ' CreateEntityFromDataReader can find it by name. For example,
                        ' SkontoBezugAuf becomes OPBuchungenKunden.[SkontoBezugAuf] as
                        ' [OPBuchungenKundenSkontoBezug].
                        sb.Append(TableAlias & ".[" & map.Value & "] as [" & TableAlias & map.Key & "], ")
                    Next
                    ' Strips the trailing ", " that the loop leaves after the last column.
                    sb.Remove(sb.Length - 2, 2)
                    sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = sb.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        ''' <summary>
        ''' Cached set list with no where clause; Update appends the BuchungsNr condition itself.
        ''' </summary>
        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sb As New Text.StringBuilder
                    Dim lstColumns As New Generic.Dictionary(Of String, String)
                    For Each map In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(map.Key)) Then
                            lstColumns.Add(map.Key, map.Value)
                        End If
                    Next

                    sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each map In lstColumns
                        sb.Append("[" & map.Value & "]=@" & map.Key & ", ")
                    Next
                    sb.Remove(sb.Length - 2, 2)
                    _SQLUpdateString = sb.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        ''' <summary>
        ''' Left returns the whole string when it is shorter than six characters, so "OP" plus
        ''' "BuchungenKunden" gives the alias "OPBuchungenKunden". It is Shared so the Shared reader
        ''' method can build the same alias names the select text uses.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & TableName
            End Get
        End Property
        Public Shared ReadOnly Property TableName As String
            Get
                Return "BuchungenKunden"
            End Get
        End Property

        ''' <summary>
        ''' Runs on every add, remove or clear on PropertiesFilter. Without it the cached SQL would
        ''' keep the old column list while CreateParamsDictFromEntity follows the new filter, and
        ''' the statements and parameters would no longer match.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(pDA As Common.VB.Classes.DataAccess)
            _DA = pDA
            ' Removing first keeps the handler attached exactly once; on a fresh instance the
            ' removal does nothing.
            RemoveHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Builds one entity from the current reader row by looking up TableAlias plus key for each
        ''' property. Properties whose column is absent keep their default value, so this also works
        ''' with a select narrowed by PropertiesFilter. GetList passes it to DA.DBSelect, which is
        ''' why it is Shared and takes only the reader.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.BuchungenKunden
            ' Collects the result column names in ordinal order. List.IndexOf compares strings
            ' exactly, including case, so the aliases produced by SQLSelectString must match these
            ' literals character for character.
            Dim dbColumns = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim result As New Entities.BuchungenKunden
            With result
                Dim orinalIndex As Integer
                orinalIndex = dbColumns.IndexOf(TableAlias & "BuchungsNr")
                If orinalIndex >= 0 Then .BuchungsNr = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "ProjektNr")
                If orinalIndex >= 0 Then .ProjektNr = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "KundenNr")
                If orinalIndex >= 0 Then .KundenNr = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "KundenName")
                If orinalIndex >= 0 Then .KundenName = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "KundenStraße")
                If orinalIndex >= 0 Then .KundenStraße = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "KundenNKZ")
                If orinalIndex >= 0 Then .KundenNKZ = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "KundenPLZ")
                If orinalIndex >= 0 Then .KundenPLZ = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "KundenOrt")
                If orinalIndex >= 0 Then .KundenOrt = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "RechnungsNr")
                If orinalIndex >= 0 Then .RechnungsNr = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Betrag")
                If orinalIndex >= 0 Then .Betrag = Common.VB.Classes.DataAccess.CDbl(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "MWST")
                If orinalIndex >= 0 Then .MWST = Common.VB.Classes.DataAccess.CDbl(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Datum")
                If orinalIndex >= 0 Then .Datum = Common.VB.Classes.DataAccess.CDate(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Fälligkeit")
                If orinalIndex >= 0 Then .Fälligkeit = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "SkontoZeit")
                If orinalIndex >= 0 Then .SkontoZeit = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Skonto")
                If orinalIndex >= 0 Then .Skonto = Common.VB.Classes.DataAccess.CDbl(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Mahnstufe")
                If orinalIndex >= 0 Then .Mahnstufe = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Mahndatum")
                If orinalIndex >= 0 Then .Mahndatum = Common.VB.Classes.DataAccess.CDate(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Buchungsart")
                If orinalIndex >= 0 Then .Buchungsart = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Bank")
                If orinalIndex >= 0 Then .Bank = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "BuchungsNrBezug")
                If orinalIndex >= 0 Then .BuchungsNrBezug = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Ausbuchen")
                If orinalIndex >= 0 Then .Ausbuchen = Common.VB.Classes.DataAccess.CDbl(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "GrundAusgebucht")
                If orinalIndex >= 0 Then .GrundAusgebucht = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "RechnungsKZ")
                If orinalIndex >= 0 Then .RechnungsKZ = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "Paletten")
                If orinalIndex >= 0 Then .Paletten = Common.VB.Classes.DataAccess.CBool(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "MandatID")
                If orinalIndex >= 0 Then .MandatID = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "MandatDatum")
                If orinalIndex >= 0 Then .MandatDatum = Common.VB.Classes.DataAccess.CDate(pDataReader(orinalIndex))
                ' The alias suffix SkontoBezug is read into the entity property SkontoBezugAuf,
                ' matching the mapping entry.
                orinalIndex = dbColumns.IndexOf(TableAlias & "SkontoBezug")
                If orinalIndex >= 0 Then .SkontoBezugAuf = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))
                ' The key ZBedDatevNr fills the property ZBedDATEVNr; only the case differs.
                orinalIndex = dbColumns.IndexOf(TableAlias & "ZBedDatevNr")
                If orinalIndex >= 0 Then .ZBedDATEVNr = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "UStG13bHinweisGedruckt")
                If orinalIndex >= 0 Then .UStG13bHinweisGedruckt = Common.VB.Classes.DataAccess.CBool(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "BearbeitetWer")
                If orinalIndex >= 0 Then .BearbeitetWer = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "BearbeitetWann")
                If orinalIndex >= 0 Then .BearbeitetWann = Common.VB.Classes.DataAccess.CDate(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "AngelegtWer")
                If orinalIndex >= 0 Then .AngelegtWer = Common.VB.Classes.DataAccess.CInt(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "AngelegtWann")
                If orinalIndex >= 0 Then .AngelegtWann = Common.VB.Classes.DataAccess.CDate(pDataReader(orinalIndex))
                orinalIndex = dbColumns.IndexOf(TableAlias & "ArchivDMSGUID")
                If orinalIndex >= 0 Then .ArchivDMSGUID = Common.VB.Classes.DataAccess.CStr(pDataReader(orinalIndex))

            End With
            Return result
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As Entities.BuchungenKunden) As Generic.Dictionary(Of String, Object)
            Dim result As New Generic.Dictionary(Of String, Object)
            With result
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BuchungsNr")) Then .Add("BuchungsNr", pEntity.BuchungsNr)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ProjektNr")) Then .Add("ProjektNr", pEntity.ProjektNr)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenNr")) Then .Add("KundenNr", pEntity.KundenNr)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenName")) Then .Add("KundenName", pEntity.KundenName)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenStraße")) Then .Add("KundenStraße", pEntity.KundenStraße)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenNKZ")) Then .Add("KundenNKZ", pEntity.KundenNKZ)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenPLZ")) Then .Add("KundenPLZ", pEntity.KundenPLZ)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("KundenOrt")) Then .Add("KundenOrt", pEntity.KundenOrt)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RechnungsNr")) Then .Add("RechnungsNr", pEntity.RechnungsNr)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Betrag")) Then .Add("Betrag", pEntity.Betrag)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MWST")) Then .Add("MWST", pEntity.MWST)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Datum")) Then .Add("Datum", pEntity.Datum)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Fälligkeit")) Then .Add("Fälligkeit", pEntity.Fälligkeit)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SkontoZeit")) Then .Add("SkontoZeit", pEntity.SkontoZeit)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Skonto")) Then .Add("Skonto", pEntity.Skonto)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Mahnstufe")) Then .Add("Mahnstufe", pEntity.Mahnstufe)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Mahndatum")) Then .Add("Mahndatum", pEntity.Mahndatum)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Buchungsart")) Then .Add("Buchungsart", pEntity.Buchungsart)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bank")) Then .Add("Bank", pEntity.Bank)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BuchungsNrBezug")) Then .Add("BuchungsNrBezug", pEntity.BuchungsNrBezug)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Ausbuchen")) Then .Add("Ausbuchen", pEntity.Ausbuchen)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GrundAusgebucht")) Then .Add("GrundAusgebucht", pEntity.GrundAusgebucht)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RechnungsKZ")) Then .Add("RechnungsKZ", pEntity.RechnungsKZ)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Paletten")) Then .Add("Paletten", pEntity.Paletten)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MandatID")) Then .Add("MandatID", pEntity.MandatID)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("MandatDatum")) Then .Add("MandatDatum", pEntity.MandatDatum)
                ' Sent under the key SkontoBezug so it binds to @SkontoBezug, even though the
                ' property is SkontoBezugAuf.
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("SkontoBezug")) Then .Add("SkontoBezug", pEntity.SkontoBezugAuf)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ZBedDatevNr")) Then .Add("ZBedDatevNr", pEntity.ZBedDATEVNr)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UStG13bHinweisGedruckt")) Then .Add("UStG13bHinweisGedruckt", pEntity.UStG13bHinweisGedruckt)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbeitetWer")) Then .Add("BearbeitetWer", pEntity.BearbeitetWer)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbeitetWann")) Then .Add("BearbeitetWann", pEntity.BearbeitetWann)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AngelegtWer")) Then .Add("AngelegtWer", pEntity.AngelegtWer)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AngelegtWann")) Then .Add("AngelegtWann", pEntity.AngelegtWann)
                If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ArchivDMSGUID")) Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)

            End With
            Return result
        End Function

        Public Sub Delete(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sqlString = "delete from " & DA.GetTableName(DBName, TableName) & " where ([BuchungsNr] = @BuchungsNr" & If(pintBuchungsNr = 0, " or [BuchungsNr] is null)", ")")
                Dim params As New Generic.Dictionary(Of String, Object)
                params.Add("BuchungsNr", pintBuchungsNr)
                DA.DBNonQuery(DBName, sqlString, params)
            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first matching row, or Nothing when none match. Passing 0 also matches null
        ''' keys, and because no order by is given, which row comes first among several is up to the
        ''' database. prefstrErrMsg is passed on to GetList, so a query error shows up there while
        ''' the result stays Nothing.
        ''' </summary>
        Public Function GetByBuchungsNr(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) As Entities.BuchungenKunden
            Dim result As Entities.BuchungenKunden = Nothing
            prefstrErrMsg = ""
            Try
                ' The condition is qualified with TableAlias because the select text names the
                ' table under that alias.
                Dim addSQL = "where (" & TableAlias & ".[BuchungsNr] = @BuchungsNr" & If(pintBuchungsNr = 0, " or " & TableAlias & ".[BuchungsNr] is null)", ")")
                Dim params As New Generic.Dictionary(Of String, Object)
                params.Add("BuchungsNr", pintBuchungsNr)
                Dim lst = GetList(addSQL, params, prefstrErrMsg)
                If lst.Count > 0 Then
                    result = lst(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Runs the cached select with the caller's where text appended after a space, and hands
        ''' each row to CreateEntityFromDataReader. OfType keeps only BuchungenKunden objects. On an
        ''' exception it returns the empty list created above, and the message comes from
        ''' ErrorHelper.GetErrMsg.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Generic.Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As Generic.List(Of Entities.BuchungenKunden)
            Dim result As New Generic.List(Of Entities.BuchungenKunden)
            prefstrErrMsg = ""
            Try
                Dim strSQL = SQLSelectString & " " & pstrAddSQL
                result = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader) _
                                    .OfType(Of Entities.BuchungenKunden).ToList
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Returns every row: it passes an empty where text and Nothing for the parameters.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As Generic.List(Of Entities.BuchungenKunden)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function
        Public Function GetListByKundeRechNrRepPrjNr(pstrKundenNr As String, pstrRechNr As String, pstrRechnungsart As String, pstrRepPrjNr As String, ByRef prefstrErrMsg As String) As Generic.List(Of Entities.BuchungenKunden)
            Dim result As New Generic.List(Of Entities.BuchungenKunden)
            prefstrErrMsg = ""
            Try
                Dim addSQL = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
                addSQL &= " and (" & TableAlias & ".[ProjektNr] = @ProjektNr" & If(String.IsNullOrEmpty(pstrRepPrjNr), " or " & TableAlias & ".[ProjektNr] is null)", ")")
                addSQL &= " and (" & TableAlias & ".[RechnungsNr] = @RechnungsNr" & If(String.IsNullOrEmpty(pstrRechNr), " or " & TableAlias & ".[RechnungsNr] is null)", ")")
                addSQL &= " and (" & TableAlias & ".[Buchungsart] = @Buchungsart)"
                Dim params As New Generic.Dictionary(Of String, Object)
                ' Parameter names must match the @names in addSQL; pstrRepPrjNr feeds ProjektNr
                ' and pstrRechnungsart feeds Buchungsart.
                params.Add("KundenNr", pstrKundenNr)
                params.Add("ProjektNr", pstrRepPrjNr)
                params.Add("RechnungsNr", pstrRechNr)
                params.Add("Buchungsart", pstrRechnungsart)
                ' GetList writes its own error text into prefstrErrMsg, so the Catch below only
                ' handles failures while building the query.
                result = GetList(addSQL, params, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try
            Return result
        End Function
        ''' <summary>
        ''' Both ranges are inclusive. The KundenNr bounds are compared as the database compares
        ''' that column. The date bounds are passed as strings and converted by the database. The
        ''' two flags decide which booking types are included.
        ''' </summary>
        Public Function GetListByRange(pstrKundenNrVon As String, pstrKundenNrbis As String, pstrDatumVon As String, pstrDatumBis As String, pblnZahlungExportieren As Boolean, pblnGutschriftenExportieren As Boolean, ByRef prefstrErrMsg As String) As Generic.List(Of Entities.BuchungenKunden)
            Dim result As New Generic.List(Of Entities.BuchungenKunden)
            prefstrErrMsg = ""
            Try
                ' Both ranges are combined with AND, so a row must fall inside both the customer
                ' range and the date range.
                Dim addSQL = "where (" & TableAlias & ".[KundenNr]>=@KundenNrVon AND " & TableAlias & ".[KundenNr]<=@KundenNrBis) "
                addSQL &= "  AND (" & TableAlias & ".[Datum]>=@DatumVon AND " & TableAlias & ".[Datum]<=@DatumBis) "

                ' Select Case True runs the first Case whose expression is True. The four flag
                ' combinations cover every possibility, so exactly one branch applies.
                Select Case True
                    ' When both flags are set, no Buchungsart condition is added, so every booking
                    ' type in the ranges is returned.
                    Case (pblnZahlungExportieren And pblnGutschriftenExportieren)
                    Case (Not pblnZahlungExportieren And pblnGutschriftenExportieren)
                        ' Without payments, credit notes are added to the base set of Rechnung and
                        ' Gewährleistung.
                        addSQL &= "AND (Buchungsart='Rechnung' or Buchungsart='Gutschrift' or Buchungsart='Gewährleistung')"
                    Case (pblnZahlungExportieren And Not pblnGutschriftenExportieren)
                        ' Without credit notes, both payment types are added to the base set.
                        addSQL &= "AND (Buchungsart='Rechnung' or Buchungsart='Gewährleistung' or Buchungsart='Zahlung' or Buchungsart='GewährZahlung')"
                    Case (Not pblnZahlungExportieren And Not pblnGutschriftenExportieren)
                        ' The narrowest case: only Rechnung and Gewährleistung.
                        addSQL &= "AND (Buchungsart='Rechnung' or Buchungsart='Gewährleistung')"
                End Select

                ' The keys must match the @KundenNrVon, @KundenNrBis, @DatumVon and @DatumBis
                ' names used in addSQL.
                Dim params As New Generic.Dictionary(Of String, Object)
                params.Add("KundenNrVon", pstrKundenNrVon)
                params.Add("KundenNrBis", pstrKundenNrbis)
                params.Add("DatumVon", pstrDatumVon)
                params.Add("DatumBis", pstrDatumBis)
                result = GetList(addSQL, params, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Writes only the columns allowed by PropertiesFilter, because the insert text and the
        ''' parameters are built under the same filter. Columns left out of the filter are not named
        ''' in the insert.
        ''' </summary>
        Public Sub Insert(pEntity As Entities.BuchungenKunden, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sqlString = Me.SQLInsertString
                Dim lstParams = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, sqlString, lstParams)
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
        Public Sub Update(pEntity As Entities.BuchungenKunden, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The set list itself has no condition, so this where clause limits the update to
                ' the row with the entity's key.
                Dim sqlString = Me.SQLUpdateString & " where [BuchungsNr] = @BuchungsNr"
                Dim lstParams = CreateParamsDictFromEntity(pEntity)
                ' Remove does nothing when the filter has already dropped BuchungsNr. Either way
                ' the key is added again below, so @BuchungsNr always exists for the where clause.
                lstParams.Remove("BuchungsNr")
                Dim dictParams As New Generic.Dictionary(Of String, Object)
                ' Copies the remaining parameters into a new dictionary and then adds BuchungsNr
                ' last. If the filter includes BuchungsNr, the set list also contains
                ' [BuchungsNr]=@BuchungsNr, which writes back the same value.
                lstParams.ToList.ForEach(Sub(kvp) dictParams.Add(kvp.Key, kvp.Value))
                dictParams.Add("BuchungsNr", pEntity.BuchungsNr)
                DA.DBNonQuery(DBName, sqlString, dictParams)
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
