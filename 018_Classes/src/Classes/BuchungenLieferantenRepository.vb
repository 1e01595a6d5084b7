' Reads and inserts supplier booking rows in the BuchungenLieferanten table of the "OP" database
' through a DataAccess instance. DBColumnMapping pairs each entity property with its column, and
' PropertiesFilter narrows which pairs take part. The SQL strings are built on first use, cached
' per instance, and cleared whenever the filter changes. The query methods append a WHERE fragment
' to the cached SELECT and pass the parameters to GetList, and CreateEntityFromDataReader maps
' each result row back to an entity. Insert fills the cached INSERT from
' CreateParamsDictFromEntity, which applies the same filter, so the columns and parameters stay
' aligned.
Imports Common.VB.Classes
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Linq

Namespace Classes
	Public Class BuchungenLieferantenRepository

		''' <summary>
		''' Supplied by the constructor and used for every table-name lookup and database call;
		''' nothing here checks it for Nothing.
		''' </summary>
		Private _DA As DataAccess
		''' <summary>
		''' An empty filter means every mapped property; otherwise only mapped keys also listed here
		''' are used, and names not in DBColumnMapping are ignored.
		''' </summary>
		Private _PropertiesFilter As New ObservableCollection(Of String)
		''' <summary>
		''' Empty means "not built yet"; the getters rebuild these three caches lazily, and
		''' Evt_PropertiesFilter_CollectionChanged empties them again.
		''' </summary>
		Private _SQLInsertString As String = ""
		Private _SQLSelectString As String = ""
		Private _SQLUpdateString As String = ""
		''' <summary>
		''' Shared by all instances and built once on first access; keys are entity property and SQL
		''' parameter names, values are database column names.
		''' </summary>
		Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

		Private ReadOnly Property DA() As DataAccess
			Get
				Return _DA
			End Get
		End Property

		Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
			Get
				If (IsNothing(_DBColumnMapping)) Then
					_DBColumnMapping = New Dictionary(Of String, String)
					' Every key equals its value here, so a column rename only needs the value
					' changed; the key must keep matching the entity property and the alias
					' lookups in CreateEntityFromDataReader.
					With _DBColumnMapping
						.Add("ArchivDMSGUID", "ArchivDMSGUID")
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
					End With
				End If
				Return _DBColumnMapping
			End Get
		End Property

		Public Shared ReadOnly Property DBName() As String
			Get
				Return "OP"
			End Get
		End Property

		Public ReadOnly Property PropertiesFilter() As ObservableCollection(Of String)
			Get
				Return _PropertiesFilter
			End Get
		End Property

		Private ReadOnly Property SQLInsertString() As String
			Get
				' With the filter {"BuchungsNr", "Betrag"} this yields "insert into <table>
				' ([BuchungsNr], [Betrag]) values (@BuchungsNr, @Betrag)", where <table> is
				' whatever DA.GetTableName returns.
				If (String.IsNullOrEmpty(_SQLInsertString)) Then
					Dim sqlString As New StringBuilder
					Dim dicColsIncluded As New Dictionary(Of String, String)

					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key)) Then
							dicColsIncluded.Add(kvp.Key, kvp.Value)
						End If
					Next

					Dim DBColNames As List(Of String) = dicColsIncluded.Values.ToList
					Dim PropNames As List(Of String) = dicColsIncluded.Keys.ToList

					sqlString.Append("insert into " & DA.GetTableName(DBName, TableName))
					' Column names go in brackets so names such as "LieferantStraße" or
					' "Fälligkeit" need no further quoting.
					sqlString.Append(" ([" & String.Join("], [", DBColNames) & "])")
					' Parameter names are the mapping keys, which must match the keys
					' CreateParamsDictFromEntity produces.
					sqlString.Append(" values (@" & String.Join(", @", PropNames) & ")")

					_SQLInsertString = sqlString.ToString
				End If
				Return _SQLInsertString
			End Get
		End Property

		Private ReadOnly Property SQLSelectString As String
			Get
				If (String.IsNullOrEmpty(_SQLSelectString)) Then
					Dim sqlString As New StringBuilder
					Dim dicColsIncluded As New Dictionary(Of String, String)

					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key)) Then
							dicColsIncluded.Add(kvp.Key, kvp.Value)
						End If
					Next

					sqlString.Append("select ")
					For Each kvp As KeyValuePair(Of String, String) In dicColsIncluded
						' Each column is aliased as TableAlias plus the property name, e.g.
						' "OPBuchungenLieferanten.[Betrag] as [OPBuchungenLieferantenBetrag]";
						' CreateEntityFromDataReader finds fields by exactly these aliases.
						sqlString.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
					Next
					' Drops the ", " left by the last column.
					sqlString.Remove(sqlString.Length - 2, 2)
					' The table alias set here is the one that the WHERE fragments built by the
					' Get methods refer to.
					sqlString.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

					_SQLSelectString = sqlString.ToString
				End If
				Return _SQLSelectString
			End Get
		End Property

		Private ReadOnly Property SQLUpdateString() As String
			Get
				If (String.IsNullOrEmpty(_SQLUpdateString)) Then
					Dim sqlString As New StringBuilder
					Dim dicColsIncluded As New Dictionary(Of String, String)

					For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
						If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key)) Then
							dicColsIncluded.Add(kvp.Key, kvp.Value)
						End If
					Next

					sqlString.Append("update " & DA.GetTableName(DBName, TableName) & " set ")

					For Each kvp As KeyValuePair(Of String, String) In dicColsIncluded
						' Produces "update <table> set [Col]=@Prop, ..." with the same filter and
						' parameter names as the insert.
						sqlString.Append("[" & kvp.Value & "]" & "=@" & kvp.Key & ", ")
					Next
					' Strips the trailing ", " after the last assignment.
					sqlString.Remove(sqlString.Length - 2, 2)

					_SQLUpdateString = sqlString.ToString
				End If
				Return _SQLUpdateString
			End Get
		End Property

		Friend Shared ReadOnly Property TableAlias As String
			Get
				' Left returns the whole string when it is shorter than 6 characters, so with
				' DBName "OP" the alias is "OPBuchungenLieferanten".
				Return Left(DBName, 6) & TableName
			End Get
		End Property

		Public Shared ReadOnly Property TableName() As String
			Get
				Return "BuchungenLieferanten"
			End Get
		End Property

		''' <summary>
		''' Any add, remove or clear on PropertiesFilter lands here, so the next use of a SQL
		''' property rebuilds it against the new filter.
		''' </summary>
		Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
			_SQLInsertString = String.Empty
			_SQLSelectString = String.Empty
			_SQLUpdateString = String.Empty
		End Sub

		Public Sub New(pDA As DataAccess)
			_DA = pDA
			' Removing first keeps exactly one subscription; on the freshly created collection the
			' removal does nothing.
			RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
			AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
		End Sub

		''' <summary>
		''' Shared so it can be handed to DA.DBSelect as a delegate. Any property whose aliased
		''' column is missing from the reader, for instance because the filter left it out, keeps
		''' its default value on the new entity.
		''' </summary>
		Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As BuchungenLieferanten
			' Builds the list of field names by index: the Integer array only supplies FieldCount
			' positions, and each element is replaced by pDataReader.GetName at that index.
			Dim columnNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
			Dim ordinal As Integer
			Dim entity As New BuchungenLieferanten

			With entity
				' IndexOf needs an exact, case-sensitive match with the alias produced by
				' SQLSelectString, and returns -1 when the column is absent, which skips the
				' assignment.
				ordinal = columnNames.IndexOf(TableAlias & "ArchivDMSGUID")
				If (ordinal >= 0) Then .ArchivDMSGUID = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "BuchungsNr")
				If (ordinal >= 0) Then .BuchungsNr = DataAccess.CInt(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "LieferantNr")
				If (ordinal >= 0) Then .LieferantNr = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "LieferantName")
				If (ordinal >= 0) Then .LieferantName = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "LieferantStraße")
				If (ordinal >= 0) Then .LieferantStraße = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "LieferantNKZ")
				If (ordinal >= 0) Then .LieferantNKZ = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "LieferantPLZ")
				If (ordinal >= 0) Then .LieferantPLZ = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "LieferantOrt")
				If (ordinal >= 0) Then .LieferantOrt = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "RechnungsNr")
				If (ordinal >= 0) Then .RechnungsNr = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Betrag")
				' Amounts (Betrag, MWST, Skonto) go through DataAccess.CDbl, dates through CDate,
				' and numbers such as Fälligkeit, SkontoZeit and Datevkonto through CInt.
				If (ordinal >= 0) Then .Betrag = DataAccess.CDbl(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "MWST")
				If (ordinal >= 0) Then .MWST = DataAccess.CDbl(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Datum")
				If (ordinal >= 0) Then .Datum = DataAccess.CDate(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Fälligkeit")
				If (ordinal >= 0) Then .Fälligkeit = DataAccess.CInt(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "SkontoZeit")
				If (ordinal >= 0) Then .SkontoZeit = DataAccess.CInt(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Skonto")
				If (ordinal >= 0) Then .Skonto = DataAccess.CDbl(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Buchungsart")
				If (ordinal >= 0) Then .Buchungsart = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Bank")
				If (ordinal >= 0) Then .Bank = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "BuchungsNrBezug")
				If (ordinal >= 0) Then .BuchungsNrBezug = DataAccess.CInt(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Datevkonto")
				If (ordinal >= 0) Then .Datevkonto = DataAccess.CInt(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "ProjektNr")
				If (ordinal >= 0) Then .ProjektNr = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Bemerkung")
				If (ordinal >= 0) Then .Bemerkung = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "ZahlungsArt")
				If (ordinal >= 0) Then .ZahlungsArt = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "DatevSkontoKonto")
				If (ordinal >= 0) Then .DatevSkontoKonto = DataAccess.CInt(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "MandatID")
				If (ordinal >= 0) Then .MandatID = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "MandatDatum")
				If (ordinal >= 0) Then .MandatDatum = DataAccess.CDate(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Datevkonto2")
				' Datevkonto2 and DatevSkontoKonto2 are read with CStr, unlike Datevkonto and
				' DatevSkontoKonto, which use CInt.
				If (ordinal >= 0) Then .Datevkonto2 = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "DatevSkontoKonto2")
				If (ordinal >= 0) Then .DatevSkontoKonto2 = DataAccess.CStr(pDataReader(ordinal))
				ordinal = columnNames.IndexOf(TableAlias & "Dokument")
				If (ordinal >= 0) Then .Dokument = DataAccess.CStr(pDataReader(ordinal))
			End With

			Return entity
		End Function

		Private Function CreateParamsDictFromEntity(pEntity As BuchungenLieferanten) As Dictionary(Of String, Object)
			Dim dicParams As New Dictionary(Of String, Object)

			With dicParams
				If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArchivDMSGUID")) Then .Add("ArchivDMSGUID", pEntity.ArchivDMSGUID)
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
			End With

			Return dicParams
		End Function

		''' <summary>
		''' Runs the cached SELECT followed by pstrAddSQL, which is expected to be a WHERE fragment
		''' that uses TableAlias. An exception leaves the result empty and puts the message from
		''' ErrorHelper into prefstrErrMsg, so callers have to check the message to tell a failure
		''' from an empty result.
		''' </summary>
		Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
			Dim resultList As New List(Of BuchungenLieferanten)
			prefstrErrMsg = ""

			Try
				Dim sqlString As String = SQLSelectString & " " & pstrAddSQL

				' OfType keeps only the items that are BuchungenLieferanten instances, so anything
				' else DBSelect returns is dropped.
				resultList = DA.DBSelect(DBName, sqlString, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of BuchungenLieferanten).ToList
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try

			Return resultList
		End Function

		Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
			' Passes no filter text and no parameters, so every row is read.
			Return GetList("", Nothing, prefstrErrMsg)
		End Function

		''' <summary>
		''' Builds its own statement, so it uses neither the cached SELECT, nor the alias, nor
		''' PropertiesFilter. Nothing is caught here: database errors reach the caller, and the
		''' scalar result is converted with CInt.
		''' </summary>
		Public Function GetHighestBuchungsNr() As Integer
			Dim strSQLAddstring As String

            strSQLAddstring = "SELECT MAX(BuchungsNr) as BuchungsNr"
            strSQLAddstring = strSQLAddstring & " from " & DA.GetTableName(DBName, TableName)

            Dim dicParams As New Dictionary(Of String, Object)

			Return CInt(DA.DBScalar(DBName, strSQLAddstring, dicParams))
		End Function

		Public Function GetByRechnungsNr(pstrRechnungsNr As String, ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
			Try
				' The fragment uses TableAlias because the cached SELECT names the table by that
				' alias.
				Dim strSQLAddstring As String = "where (" & TableAlias & ".[RechnungsNr]=@RechnungsNr ) "
				Dim dicParams As New Dictionary(Of String, Object)
				dicParams.Add("RechnungsNr", pstrRechnungsNr)

				' GetList resets prefstrErrMsg and catches its own database errors, so this Catch
				' only sees exceptions from building the query text and parameters.
				Dim resultList = GetList(strSQLAddstring, dicParams, prefstrErrMsg)

				Return resultList
			Catch ex As Exception
				prefstrErrMsg = ex.Message.ToString
				Return New List(Of BuchungenLieferanten)
			End Try
		End Function

		Public Function GetByBuchung(buchung As BuchungenLieferanten, ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
			Try
				' Returns rows equal to the given booking on all five fields: supplier number,
				' invoice number, amount, date and booking type. The Datum comparison is exact,
				' including any time part.
				Dim strSQLAddstring As String = "where (" & TableAlias & ".[LieferantNr]=@LieferantNr AND " & TableAlias & ".[RechnungsNr]=@RechnungsNr AND " & TableAlias & ".[Betrag]=@Betrag AND " & TableAlias & ".[Datum]=@Datum AND " & TableAlias & ".[Buchungsart]=@Buchungsart) "
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("LieferantNr", buchung.LieferantNr)
                dicParams.Add("RechnungsNr", buchung.RechnungsNr)
                dicParams.Add("Betrag", buchung.Betrag)
                dicParams.Add("Datum", buchung.Datum)
                dicParams.Add("Buchungsart", buchung.Buchungsart)

				Dim resultList = GetList(strSQLAddstring, dicParams, prefstrErrMsg)

				Return resultList
			Catch ex As Exception
				prefstrErrMsg = ex.Message.ToString
				Return New List(Of BuchungenLieferanten)
			End Try
		End Function

        ''' <summary>
        ''' Selects bookings by an inclusive supplier-number range and an inclusive date range,
        ''' which covers whole days, then narrows the result by booking type according to the two
        ''' flags.
        ''' </summary>
        Public Function GetListByRange(pstrLieferantNrVon As String, pstrLieferantNrbis As String, pstrDatumVon As String, pstrDatumBis As String, pblnZahlungExportieren As Boolean, pblnGutschriftenExportieren As Boolean, ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
            Dim resultList As New List(Of BuchungenLieferanten)
            prefstrErrMsg = ""

            Try
                Dim strSQLAddstring As String = "where (" & TableAlias & ".[LieferantNr]>=@LieferantNrVon AND " & TableAlias & ".[LieferantNr]<=@LieferantNrBis) "

                strSQLAddstring = strSQLAddstring & "  AND (" & TableAlias & ".[Datum]>=@DatumVon AND " & TableAlias & ".[Datum]<=@DatumBis) "

                ' Select Case True runs the first case whose condition is True. Both flags set
                ' adds no booking-type condition; otherwise "Rechnung" is always kept, and the
                ' flags add "Zahlung" or "Gutschrift". For example, Zahlung True and Gutschriften
                ' False gives "Rechnung or Zahlung".
                Select Case True
                    Case pblnZahlungExportieren = True And pblnGutschriftenExportieren = True
                    Case pblnZahlungExportieren = False And pblnGutschriftenExportieren = True
                        ' The booking-type literals are written inline with an unqualified column
                        ' name, which resolves because the SELECT reads a single aliased table.
                        strSQLAddstring = strSQLAddstring & "AND (Buchungsart='Rechnung' or Buchungsart='Gutschrift')"
                    Case pblnZahlungExportieren = True And pblnGutschriftenExportieren = False
                        strSQLAddstring = strSQLAddstring & "AND (Buchungsart='Rechnung' or Buchungsart='Zahlung')"
                    Case pblnZahlungExportieren = False And pblnGutschriftenExportieren = False
                        strSQLAddstring = strSQLAddstring & "AND (Buchungsart='Rechnung')"
                End Select

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("LieferantNrVon", pstrLieferantNrVon)
                dicParams.Add("LieferantNrBis", pstrLieferantNrbis)
                ' Keeps only the text before the first space and appends a fixed time: "<date>
                ' 14:30" becomes "<date> 00:00:00" for Von, and "<date> 23:59:59" for Bis, so the
                ' whole end day is included. A Nothing argument throws here, and the Catch below
                ' reports the message.
                pstrDatumVon = pstrDatumVon.Split(" "c).First.ToString & " 00:00:00"
                pstrDatumBis = pstrDatumBis.Split(" "c).First.ToString & " 23:59:59"
                dicParams.Add("DatumVon", pstrDatumVon)
                dicParams.Add("DatumBis", pstrDatumBis)

                resultList = GetList(strSQLAddstring, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try

            Return resultList
        End Function

        ''' <summary>
        ''' Does not check for an existing row first; if the database rejects the row, for instance
        ''' as a duplicate, the error shows up only in prefstrErrMsg.
        ''' </summary>
        Public Sub Insert(pEntity As BuchungenLieferanten, ByRef prefstrErrMsg As String)
			prefstrErrMsg = ""

			Try
				Dim sqlString As String = SQLInsertString

				' Built after SQLInsertString has been read, and with the same filter, so every
				' @name in the statement has a matching dictionary entry.
				Dim dicParams = CreateParamsDictFromEntity(pEntity)

				DA.DBNonQuery(DBName, sqlString, dicParams)
			Catch ex As Exception
				prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
			End Try
		End Sub

	End Class

End Namespace
