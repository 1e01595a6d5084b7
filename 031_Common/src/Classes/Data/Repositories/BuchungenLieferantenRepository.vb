' Maps rows of the BuchungenLieferanten table to entity objects and back, building its select,
' insert and update SQL text from the shared column mapping. The three SQL strings are built
' lazily on first use and limited to the names in PropertiesFilter when that collection is
' non-empty. They stay cached until the filter changes, when a collection-changed handler clears
' all three. Reads go through the private GetList, which appends a where clause to the cached
' select and hands each reader row to CreateEntityFromDataReader. Writes turn an entity into a
' parameter dictionary whose keys match the @ names in the SQL, and the query and write methods
' catch exceptions and report them through a ByRef error string that they reset to empty on entry.
Imports System.Collections.ObjectModel
Imports System.Text
Imports Common.VB.Classes


Namespace Classes.Data.Repositories
    Public Class BuchungenLieferantenRepository

        ''' <summary>
        ''' Data access object given to the constructor; it resolves the physical table name and
        ''' runs every select and non-query this repository issues.
        ''' </summary>
        Private _DA As DataAccess

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property


        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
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

                    End With
                End If
                Return _DBColumnMapping
            End Get

        End Property
        ''' <summary>
        ''' Backing field for the shared mapping; it stays Nothing until DBColumnMapping is first
        ''' read.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Database name passed to DA.GetTableName and the DA execute calls; its first six
        ''' characters also start TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "OP"
            End Get
        End Property


        ''' <summary>
        ''' Mapping keys that restrict the generated SQL and parameters; an empty collection means
        ''' every column. Any change clears the cached SQL through the handler wired up in the
        ''' constructor.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        Public ReadOnly Property PropertiesFilter() As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        ''' <summary>
        ''' Cached insert statement; an empty string means it is rebuilt on the next read.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQLInsert As New StringBuilder()
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvpColumnMapping In DBColumnMapping
                        ' The same filter rule appears in all three SQL builders and in
                        ' CreateParamsDictFromEntity, so every @name in the SQL has a matching
                        ' parameter; changing it in only one place would break that pairing.
                        If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key)) Then
                            dicColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                        End If
                    Next
                    ' Keys and Values of one dictionary enumerate in matching order, so the nth
                    ' column name lines up with the nth parameter name.
                    Dim lstColumns = dicColumnMapping.Values.ToList
                    Dim lstParams = dicColumnMapping.Keys.ToList


                    ' With the filter {"Betrag", "Datum"} this yields insert into <table>
                    ' ([Betrag], [Datum]) values (@Betrag, @Datum), where <table> is whatever
                    ' DA.GetTableName returns.
                    strSQLInsert.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strSQLInsert.Append(" ([" & String.Join("], [", lstColumns) & "])")
                    strSQLInsert.Append(" values (@" & String.Join(", @", lstParams) & ")")

                    _SQLInsertString = strSQLInsert.ToString
                End If

                Return _SQLInsertString

            End Get
        End Property

        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQLSelect As New StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvpColumnMapping In DBColumnMapping
                        If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key)) Then
                            dicColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                        End If
                    Next

                    strSQLSelect.Append("select ")
                    For Each kvpColumnMapping As KeyValuePair(Of String, String) In dicColumnMapping
                        ' Each column is selected under the alias TableAlias plus key, for example
                        ' OPBuchungenLieferanten.[Betrag] as [OPBuchungenLieferantenBetrag].
                        ' CreateEntityFromDataReader looks up columns by exactly this prefixed
                        ' name.
                        strSQLSelect.Append(TableAlias & ".[" & kvpColumnMapping.Value & "] as [" & TableAlias & kvpColumnMapping.Key & "], ")
                    Next
                    ' Drops the ", " left after the last column.
                    strSQLSelect.Remove(strSQLSelect.Length - 2, 2)
                    ' The alias after from is the one the column prefixes and the callers' where
                    ' clauses refer to.
                    strSQLSelect.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = strSQLSelect.ToString
                End If

                Return _SQLSelectString

            End Get
        End Property

        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQLUpdate As New StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvpColumnMapping In DBColumnMapping
                        If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key)) Then
                            dicColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                        End If
                    Next
                    ' The key column is never set by an update; it only identifies the row in the
                    ' where clause that Update appends.
                    dicColumnMapping.Remove("BuchungsNr")

                    ' No where clause here: Update appends one on each call, so the cached string
                    ' stays the same for every row.
                    strSQLUpdate.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvpColumnMapping As KeyValuePair(Of String, String) In dicColumnMapping
                        strSQLUpdate.Append("[" & kvpColumnMapping.Value & "]=@" & kvpColumnMapping.Key & ", ")
                    Next
                    ' Drops the ", " left after the last assignment.
                    strSQLUpdate.Remove(strSQLUpdate.Length - 2, 2)

                    _SQLUpdateString = strSQLUpdate.ToString
                End If

                Return _SQLUpdateString

            End Get
        End Property

        ''' <summary>
        ''' Left returns the whole string when it is shorter than six characters, so with DBName
        ''' "OP" the alias is "OPBuchungenLieferanten".
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & TableName
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "BuchungenLieferanten"
            End Get
        End Property

        ''' <summary>
        ''' Clearing the caches makes the next access rebuild the SQL for the new filter. Without
        ''' this, the SQL would keep the old column list while CreateParamsDictFromEntity already
        ''' follows the new one.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(pDA As DataAccess)
            _DA = pDA

            ' Removing before adding ensures the handler is attached only once; for the fresh
            ' collection in a new instance, the removal does nothing.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

        End Sub

        ''' <summary>
        ''' Shared so it can be handed to DBSelect as a delegate; it builds one entity from the
        ''' reader's current row. A column absent from the result, for example one left out by the
        ''' filter, leaves that property at its default value.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.BuchungenLieferanten

            ' The array of FieldCount zeros only supplies positions; the indexed Select overload
            ' turns each position into its column name, in reader order. A FieldCount of 0 gives
            ' an empty list.
            Dim lstColumns As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(intZero, intPos) pDataReader.GetName(intPos)).ToList
            Dim intIndex As Integer
            Dim pEntity As New Entities.BuchungenLieferanten

            With pEntity
                ' IndexOf needs an exact match on the prefixed alias and returns -1 when the
                ' column is not in the result.
                intIndex = lstColumns.IndexOf(TableAlias & "BuchungsNr")
                ' The raw reader value, which may be DBNull, is handed to the DataAccess
                ' conversion helpers rather than cast directly.
                If intIndex >= 0 Then .BuchungsNr = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "LieferantNr")
                If intIndex >= 0 Then .LieferantNr = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "LieferantName")
                If intIndex >= 0 Then .LieferantName = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "LieferantStraße")
                If intIndex >= 0 Then .LieferantStraße = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "LieferantNKZ")
                If intIndex >= 0 Then .LieferantNKZ = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "LieferantPLZ")
                If intIndex >= 0 Then .LieferantPLZ = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "LieferantOrt")
                If intIndex >= 0 Then .LieferantOrt = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "RechnungsNr")
                If intIndex >= 0 Then .RechnungsNr = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Betrag")
                ' Betrag, MWST and Skonto are read as Double, while Fälligkeit and SkontoZeit are
                ' read as Integer.
                If intIndex >= 0 Then .Betrag = DataAccess.CDbl(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "MWST")
                If intIndex >= 0 Then .MWST = DataAccess.CDbl(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Datum")
                If intIndex >= 0 Then .Datum = DataAccess.CDate(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Fälligkeit")
                If intIndex >= 0 Then .Fälligkeit = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "SkontoZeit")
                If intIndex >= 0 Then .SkontoZeit = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Skonto")
                If intIndex >= 0 Then .Skonto = DataAccess.CDbl(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Buchungsart")
                If intIndex >= 0 Then .Buchungsart = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Bank")
                If intIndex >= 0 Then .Bank = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "BuchungsNrBezug")
                If intIndex >= 0 Then .BuchungsNrBezug = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Datevkonto")
                If intIndex >= 0 Then .Datevkonto = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "ProjektNr")
                If intIndex >= 0 Then .ProjektNr = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Bemerkung")
                If intIndex >= 0 Then .Bemerkung = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "ZahlungsArt")
                If intIndex >= 0 Then .ZahlungsArt = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "DatevSkontoKonto")
                If intIndex >= 0 Then .DatevSkontoKonto = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "MandatID")
                If intIndex >= 0 Then .MandatID = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "MandatDatum")
                If intIndex >= 0 Then .MandatDatum = DataAccess.CDate(pDataReader(intIndex))

                ' Datevkonto2 and DatevSkontoKonto2 are read as strings, unlike Datevkonto and
                ' DatevSkontoKonto, which are read as integers.
                intIndex = lstColumns.IndexOf(TableAlias & "Datevkonto2")
                If intIndex >= 0 Then .Datevkonto2 = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "DatevSkontoKonto2")
                If intIndex >= 0 Then .DatevSkontoKonto2 = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "Dokument")
                If intIndex >= 0 Then .Dokument = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "StatusRechnung")
                If intIndex >= 0 Then .StatusRechnung = DataAccess.CStr(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "BenutzerNummer")
                If intIndex >= 0 Then .BenutzerNummer = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "BearbeitetWer")
                If intIndex >= 0 Then .BearbeitetWer = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "BearbeitetWann")
                If intIndex >= 0 Then .BearbeitetWann = DataAccess.CDate(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "AngelegtWer")
                If intIndex >= 0 Then .AngelegtWer = DataAccess.CInt(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "AngelegtWann")
                If intIndex >= 0 Then .AngelegtWann = DataAccess.CDate(pDataReader(intIndex))

                intIndex = lstColumns.IndexOf(TableAlias & "ArchivDMSGUID")
                If intIndex >= 0 Then .ArchivDMSGUID = DataAccess.CStr(pDataReader(intIndex))

            End With

            Return (pEntity)

        End Function

        Private Function CreateParamsDictFromEntity(pEntity As Entities.BuchungenLieferanten) As Dictionary(Of String, Object)
            Dim dicParams = New Dictionary(Of String, Object)
            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BuchungsNr") Then .Add("BuchungsNr", pEntity.BuchungsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNr") Then .Add("LieferantNr", pEntity.LieferantNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantName") Then .Add("LieferantName", pEntity.LieferantName)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantStraße") Then .Add("LieferantStraße", pEntity.LieferantStraße)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNKZ") Then .Add("LieferantNKZ", pEntity.LieferantNKZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantPLZ") Then .Add("LieferantPLZ", pEntity.LieferantPLZ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantOrt") Then .Add("LieferantOrt", pEntity.LieferantOrt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RechnungsNr") Then .Add("RechnungsNr", pEntity.RechnungsNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Betrag") Then .Add("Betrag", pEntity.Betrag)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MWST") Then .Add("MWST", pEntity.MWST)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fälligkeit") Then .Add("Fälligkeit", pEntity.Fälligkeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("SkontoZeit") Then .Add("SkontoZeit", pEntity.SkontoZeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Skonto") Then .Add("Skonto", pEntity.Skonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Buchungsart") Then .Add("Buchungsart", pEntity.Buchungsart)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bank") Then .Add("Bank", pEntity.Bank)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BuchungsNrBezug") Then .Add("BuchungsNrBezug", pEntity.BuchungsNrBezug)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datevkonto") Then .Add("Datevkonto", pEntity.Datevkonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektNr") Then .Add("ProjektNr", pEntity.ProjektNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bemerkung") Then .Add("Bemerkung", pEntity.Bemerkung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ZahlungsArt") Then .Add("ZahlungsArt", pEntity.ZahlungsArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatevSkontoKonto") Then .Add("DatevSkontoKonto", pEntity.DatevSkontoKonto)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MandatID") Then .Add("MandatID", pEntity.MandatID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MandatDatum") Then .Add("MandatDatum", pEntity.MandatDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datevkonto2") Then .Add("Datevkonto2", pEntity.Datevkonto2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatevSkontoKonto2") Then .Add("DatevSkontoKonto2", pEntity.DatevSkontoKonto2)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dokument") Then .Add("Dokument", pEntity.Dokument)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StatusRechnung") Then .Add("StatusRechnung", pEntity.StatusRechnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BenutzerNummer") Then .Add("BenutzerNummer", pEntity.BenutzerNummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWer") Then .Add("BearbeitetWer", pEntity.BearbeitetWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetWann") Then .Add("BearbeitetWann", pEntity.BearbeitetWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then .Add("AngelegtWer", pEntity.AngelegtWer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then .Add("AngelegtWann", pEntity.AngelegtWann)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchivDMSGUID") Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)

            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' Returns the first matching row, or Nothing when there is none or the query fails; a
        ''' query failure inside GetList arrives here through the shared ByRef message.
        ''' </summary>
        Public Function GetByBuchungsNr(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) As Entities.BuchungenLieferanten
            Dim pEnttity As Entities.BuchungenLieferanten = Nothing

            prefstrErrMsg = ""

            Try
                ' The column is qualified with TableAlias because the select statement aliases the
                ' table.
                Dim strAddSQL = "where " & TableAlias & ".[BuchungsNr] = @BuchungsNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("BuchungsNr", pintBuchungsNr)
                Dim lstEnttity = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEnttity.Count > 0 Then pEnttity = lstEnttity(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return pEnttity

        End Function

        ''' <summary>
        ''' Same pattern as GetByBuchungsNr; if several rows share the document value, the first one
        ''' the database returns wins.
        ''' </summary>
        Public Function GetByDokument(pstrDokument As String, ByRef prefstrErrMsg As String) As Entities.BuchungenLieferanten
            Dim pEnttity As Entities.BuchungenLieferanten = Nothing

            prefstrErrMsg = ""

            Try
                Dim strAddSQL = "where " & TableAlias & ".[Dokument] = @Dokument"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Dokument", pstrDokument)
                Dim lstEnttity = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEnttity.Count > 0 Then pEnttity = lstEnttity(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return pEnttity

        End Function

        ''' <summary>
        ''' pstrAddSQL is appended verbatim after the from clause, so it must refer to columns
        ''' through TableAlias, and its values belong in pdicParams.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten)
            Dim lstEntities As New List(Of Entities.BuchungenLieferanten)

            prefstrErrMsg = ""

            Try

                Dim strSQL = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only the items of the entity type from whatever DBSelect returns.
                lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.BuchungenLieferanten).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return lstEntities

        End Function
        ''' <summary>
        ''' No where clause and no parameters: every row is returned, limited to the filtered
        ''' columns.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function
        ''' <summary>
        ''' Both ranges are inclusive at each end. The bounds are passed as strings, so how they
        ''' compare depends on the column types in the database.
        ''' </summary>
        Public Function GetListByRange(pstrLieferantNrVon As String, pstrLieferantNrbis As String, pstrDatumVon As String, pstrDatumBis As String, pblnZahlungExportieren As Boolean, pblnGutschriftenExportieren As Boolean, ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten)
            Dim lstEntities As New List(Of Entities.BuchungenLieferanten)

            prefstrErrMsg = ""

            Try

                Dim strAddSQL = "where (" & TableAlias & ".[LieferantNr]>=@LieferantNrVon AND " & TableAlias & ".[LieferantNr]<=@LieferantNrBis) "
                strAddSQL &= "  AND (" & TableAlias & ".[Datum]>=@DatumVon AND " & TableAlias & ".[Datum]<=@DatumBis) "
                ' Select Case True runs the first case whose expression is True, and the four
                ' cases cover every combination of the two flags. Rechnung rows are always
                ' included; for example, Zahlung True and Gutschriften False adds the
                ' Rechnung-or-Zahlung condition.
                Select Case True
                    Case pblnZahlungExportieren And pblnGutschriftenExportieren
                        ' => Alle Buchungsarten selektieren, also nichts anfügen
                    Case Not pblnZahlungExportieren And pblnGutschriftenExportieren
                        strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Gutschrift')"
                    Case pblnZahlungExportieren And Not pblnGutschriftenExportieren
                        strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung' or Buchungsart='Zahlung')"
                    Case Not pblnZahlungExportieren And Not pblnGutschriftenExportieren
                        strAddSQL = strAddSQL & "AND (Buchungsart='Rechnung')"
                End Select
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("LieferantNrVon", pstrLieferantNrVon)
                dicParams.Add("LieferantNrBis", pstrLieferantNrbis)
                dicParams.Add("DatumVon", pstrDatumVon)
                dicParams.Add("DatumBis", pstrDatumBis)
                lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try

            Return lstEntities

        End Function

        ''' <summary>
        ''' Runs the insert built from the filtered mapping; BuchungsNr is written as an ordinary
        ''' value unless the filter leaves it out.
        ''' </summary>
        Public Sub Insert(pEntity As Entities.BuchungenLieferanten, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL = SQLInsertString
                Dim dicParams = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        Public Sub Update(pEntity As Entities.BuchungenLieferanten, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL = SQLUpdateString
                ' The where clause is appended per call, so the cached update string itself stays
                ' unqualified.
                strSQL = strSQL & " where [BuchungsNr] = @BuchungsNr"
                Dim dicParams = CreateParamsDictFromEntity(pEntity)

                ' BuchungsNr is removed and then added last to a new dictionary, so the where
                ' parameter is present even when the filter leaves BuchungsNr out of the entity
                ' parameters.
                dicParams.Remove("BuchungsNr")
                Dim dicUpdateParams As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp) dicUpdateParams.Add(kvp.Key, kvp.Value))
                dicUpdateParams.Add("BuchungsNr", pEntity.BuchungsNr)

                DA.DBNonQuery(String.Empty, strSQL, dicUpdateParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

    End Class
End Namespace
