' Builds report data for project planning from SQL Server tables: a per-day hours record for one
' project, a timeline of planned project days for an overview chart, and a weekly assignment grid
' of staff, vehicles and machines per project. Each shared function runs its own query, turns the
' rows into plain objects and returns a list; they share nothing but the lookups and connection
' settings read from AppSettings. The first reads through the DataAccess helper and shows an error
' dialog on failure, while the other two open their own SqlConnection and silently return an empty
' list on any error.
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports EvdaVel.Shared
Imports Common.VB.Dialogs

Namespace PlanData
Partial Public Class ProjektData

#Region "Nachkalkulation"

	''' <summary>
	''' Returns one entry per day that has counted hours, plus days that only carry a note; both
	''' date bounds are optional and inclusive. Hours come from Nachka_Lohnwerte in the "Nachka"
	''' database, notes and weather from Plan_Zusatz_Info in the "Plan" database.
	''' </summary>
	Public Shared Function GetDataProjektStundenNachweis(pPrj As DataObjects.DataObjectProjekt, pdatDatumVon As Date?, pdatDatumBis As Date?) As List(Of DataObjects.DataObjectProjektStundenNachweis)

		Dim result As New List(Of DataObjects.DataObjectProjektStundenNachweis)

		Try

			Dim tmpData As New List(Of DataObjects.DataObjectProjektStundenNachweis)
			' Snapshot of the wage types, used below to decide for each slot whether its hours
			' count.
			Dim lstLohnarten As List(Of DataObjects.DataObjectLohnart) = AppSettings.Lohnarten.ToList

			'Nachka
			Dim da As Common.VB.Classes.DataAccess = AppSettings.DataAccess

			' Undated rows are excluded in SQL, and each bound is appended only when given, so
			' with neither bound every dated row of the project is read.
			Dim strSQL As String = "SELECT * FROM Nachka_Lohnwerte WHERE PrjNr=@PrjNr AND NOT Datum IS NULL"
			Dim arrParameters As New Dictionary(Of String, Object)
			arrParameters.Add("PrjNr", pPrj.PrjNr)
			If pdatDatumVon.HasValue Then
				strSQL &= " AND Datum >= @DatumVon"
				arrParameters.Add("DatumVon", pdatDatumVon)
			End If
			If pdatDatumBis.HasValue Then
				strSQL &= " AND Datum <= @DatumBis"
				arrParameters.Add("DatumBis", pdatDatumBis)
			End If
			Dim dsTemp As DataSet = da.DBSelectDS("Nachka", strSQL, arrParameters)

			Dim lst As New List(Of Dictionary(Of String, Object))
			For Each dataRow As DataRow In dsTemp.Tables(0).Rows

				Dim da1 As New Dictionary(Of String, Object)

				da1.Add("Datum", Common.VB.Classes.DataAccess.CDate(dataRow("Datum")))
				da1.Add("PrjNr", Common.VB.Classes.DataAccess.CStr(dataRow("PrjNr")))

				' Each row carries ten slot pairs: Stunden_n belongs to the wage type in
				' LohnartRecNr_n.
				For i = 1 To 10
					da1.Add("Stunden_" & i.ToString, Common.VB.Classes.DataAccess.CDbl(dataRow("Stunden_" & i.ToString)))
				Next

				For i = 1 To 10
					da1.Add("LohnartRecNr_" & i.ToString, Common.VB.Classes.DataAccess.CInt(dataRow("LohnartRecNr_" & i.ToString)))
				Next

				lst.Add(da1)

			Next
			' Dates are cut to the day so rows with different times on the same day are grouped
			' together by the per-day loop below.
			lst.RemoveAll(Function(lw As Dictionary(Of String, Object)) IsNothing(lw.Item("Datum")))
			lst.ForEach(Sub(lw As Dictionary(Of String, Object)) lw.Item("Datum") = CDate(lw.Item("Datum")).Date)

			strSQL = "SELECT * FROM Plan_Zusatz_Info WHERE PrjNr=@PrjNr AND NOT Datum IS NULL"
			' The parameter dictionary is reused, so it must be cleared before refilling or adding
			' the same keys again would throw.
			arrParameters.Clear()
			arrParameters.Add("PrjNr", pPrj.PrjNr)
			If pdatDatumVon.HasValue Then
				strSQL &= " AND Datum >= @DatumVon"
				arrParameters.Add("DatumVon", pdatDatumVon)
			End If
			If pdatDatumBis.HasValue Then
				strSQL &= " AND Datum <= @DatumBis"
				arrParameters.Add("DatumBis", pdatDatumBis)
			End If
			dsTemp = da.DBSelectDS("Plan", strSQL, arrParameters)

			Dim lstNotizen As New List(Of Dictionary(Of String, Object))
			For Each dataRow As DataRow In dsTemp.Tables(0).Rows

				Dim daZusatz As New Dictionary(Of String, Object)

				daZusatz.Add("Datum", Common.VB.Classes.DataAccess.CDate(dataRow("Datum")))
				daZusatz.Add("PrjNr", Common.VB.Classes.DataAccess.CStr(dataRow("PrjNr")))
				daZusatz.Add("Wetter", Common.VB.Classes.DataAccess.CStr(dataRow("Wetter")))
				daZusatz.Add("Notizen", Common.VB.Classes.DataAccess.CStr(dataRow("Notizen")))

				lstNotizen.Add(daZusatz)

			Next
			lstNotizen.RemoveAll(Function(lw As Dictionary(Of String, Object)) IsNothing(lw.Item("Datum")))
			lstNotizen.ForEach(Sub(lw As Dictionary(Of String, Object)) lw.Item("Datum") = CDate(lw.Item("Datum")).Date)

			' Distinct days in ascending order; for each day all of its rows are summed together.
			Dim lstDaten As IEnumerable(Of Date) = lst.Select(Function(lw As Dictionary(Of String, Object)) CDate(lw.Item("Datum"))).Distinct
			Dim query As List(Of Date) = lstDaten.OrderBy(Function(d) d).ToList

			For Each dat As Date In query

				Dim lstDaTemp As List(Of Dictionary(Of String, Object)) = lst.Where(Function(lw As Dictionary(Of String, Object)) CDate(lw.Item("Datum")) = dat).ToList
				Dim dblText As Double = 0

				For Each dicZeile As Dictionary(Of String, Object) In lstDaTemp
					For i = 1 To 10
						Dim intLohnartRecnr As Integer = CInt(dicZeile.Item("LohnartRecNr_" & i.ToString))
						Dim q As DataObjects.DataObjectLohnart = lstLohnarten.FirstOrDefault(Function(lw) lw.RecordNr = intLohnartRecnr)
						' A slot counts only if its record number matches a known wage type that
						' is not flagged StundenNichtRechnen. Each value is rounded to two places
						' before adding, so slots of 1.125 and 2.5 hours add up to 1.13 + 2.5 =
						' 3.63.
						If Not IsNothing(q) AndAlso q.StundenNichtRechnen = False Then
							dblText += Math.Round(CDbl(dicZeile.Item("Stunden_" & i.ToString)), 2, MidpointRounding.AwayFromZero)
						End If
					Next
				Next

				' A day whose counted hours total zero gets no entry here, although it can still
				' appear below through a note.
				If dblText <> 0 Then
					Dim dataNachweis As New DataObjects.DataObjectProjektStundenNachweis With {
							.Datum = dat,
							.Stunden = dblText
										}
					tmpData.Add(dataNachweis)
				End If
			Next

			' Notizen/Wetter in Liste einfügen
			For Each dicZeile As Dictionary(Of String, Object) In lstNotizen
				' Notes are merged into the existing day entry; without one, a zero-hour entry is
				' created only when Notizen is non-empty, so weather alone on a day without hours
				' is dropped. When several rows share a day, the last one processed overwrites
				' note and weather on that entry.
				Dim dat As Date = CDate(dicZeile.Item("Datum"))
				Dim strNotizen As String = CStr(dicZeile.Item("Notizen"))
				Dim strWetter As String = CStr(dicZeile.Item("Wetter"))
				Dim q As DataObjects.DataObjectProjektStundenNachweis = tmpData.FirstOrDefault(Function(lw) dat = lw.Datum)
				If Not IsNothing(q) Then
					q.ProjektNotizen = strNotizen
					q.Wetter = strWetter
				Else
					If Not String.IsNullOrEmpty(strNotizen) Then
						Dim dataNachweis As New DataObjects.DataObjectProjektStundenNachweis With {
							.Datum = dat,
							.Stunden = 0,
							.ProjektNotizen = strNotizen,
							.Wetter = strWetter
										}
						tmpData.Add(dataNachweis)
					End If
				End If
			Next

			' Aufsteigend sortieren
			result = tmpData.OrderBy(Function(pt) pt.Datum).ToList

		Catch ex As Exception

			' The error dialog is shown and the empty list is returned, because result is only
			' assigned after all processing has succeeded.
			CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

		End Try

		Return result

	End Function

#End Region

#Region "Projekt Übersicht"

	''' <summary>
	''' Returns one timeline Item per distinct project number and date within the inclusive range,
	''' limited to a single project when pstrPrjNr is given.
	''' </summary>
	Public Shared Function GetDataProjektÜbersicht(ByVal pdatStart As Date, ByVal pdatEnd As Date, Optional ByVal pstrPrjNr As String = Nothing) As List(Of Item)

		Dim result As New List(Of DataObjects.DataObjectProjekt)
		Dim strSQL As String = ""

		' Left joins keep planning rows even when project master data or the construction phase is
		' missing; those columns then arrive as DBNull and are left out of the tooltip.
		strSQL = "SELECT Plan_Projektdaten.PrjNr, Plan_Projektdaten.Datum, Plan_Projektdaten.BZPGUID, " &
				"Plan_Projektdaten.Reparatur as Reparatur, Plan_BZP_Bauphasen.Bezeichnung as BZPBezeichnung, " &
				"Plan_BZP_Projekte.PrjBezeichnung as ProjektBezeichnung, Plan_BZP_Projekte.Kunde as ProjektKunde, " &
				"Plan_BZP_Projekte.Suchbegriff as ProjektSuchbegriff " &
				"FROM Plan_Projektdaten LEFT OUTER JOIN Plan_BZP_Projekte ON Plan_Projektdaten.PrjNr = Plan_BZP_Projekte.PrjNr " &
				"LEFT OUTER JOIN Plan_BZP_Bauphasen ON Plan_Projektdaten.BZPGUID = Plan_BZP_Bauphasen.BZPGUID "

		strSQL &= " WHERE (Plan_Projektdaten.Datum >= @DatumVon AND Plan_Projektdaten.Datum <= @DatumBis)"
		' ggf. auf gewünschtes Projekt einschränken
		If Not IsNothing(pstrPrjNr) Then
			strSQL &= " AND (Plan_Projektdaten.PrjNr = @PrjNr)"
		End If

		' sortieren
		strSQL &= " ORDER BY Plan_Projektdaten.PrjNr, Plan_Projektdaten.Datum"

		Dim lst As New List(Of Item)
		Dim ds As New DataSet
		Dim objConnection As SqlClient.SqlConnection
		Dim objCommand As SqlClient.SqlCommand

		Try
			objConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
			objCommand = New SqlClient.SqlCommand(strSQL, objConnection)
			objCommand.Parameters.AddWithValue("@DatumVon", pdatStart)
			objCommand.Parameters.AddWithValue("@DatumBis", pdatEnd)
			If Not IsNothing(pstrPrjNr) Then
				objCommand.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
			End If
			Dim da As New SqlClient.SqlDataAdapter

			objConnection.Open()
			da.SelectCommand = objCommand
			da.Fill(ds)
			objConnection.Close()

			objConnection = Nothing

			' strPrjNr holds the previous row's project number joined with its date text. Because
			' the query is ordered by project and date, several rows for the same project and day
			' are adjacent, and only the first of them produces an item; three resource rows for
			' one project on one day yield a single entry.
			Dim strPrjNr As String = ""
			Dim datStartProjekt As New Date(2000, 1, 1)
			Dim datEndProjekt As New Date(2000, 1, 1)

			For Each row As DataRow In ds.Tables(0).Rows

				If row.Item("PrjNr") + row.Item("Datum").ToString <> strPrjNr Then

					strPrjNr = row.Item("PrjNr") + row.Item("Datum").ToString
					Dim strRep As String = IIf(CBool(row.Item("Reparatur")), "Reparatur", "Projekt")

					' Tooltip text lists the project, then each available master field on its own
					' line, and the phase after a blank line only when BZPGUID is non-empty.
					Dim di As String = "Projekt: " + row.Item("PrjNr") + vbCrLf

					If Not IsDBNull(row.Item("ProjektBezeichnung")) Then
						di += "Bezeichnung: " + row.Item("ProjektBezeichnung") + vbCrLf
					End If
					If Not IsDBNull(row.Item("ProjektKunde")) Then
						di += "Kunde: " + row.Item("ProjektKunde") + vbCrLf
					End If
					If Not IsDBNull(row.Item("ProjektSuchbegriff")) Then
						di += "Suchbegriff: " + row.Item("ProjektSuchbegriff") + vbCrLf
					End If
					If Not IsDBNull(row.Item("BZPGUID")) AndAlso Not String.IsNullOrEmpty(row.Item("BZPGUID")) Then
						di += vbCrLf + "Bauphase: " + row.Item("BZPBezeichnung")
					End If

					' Each item starts at the row's date and lasts 1439 minutes, one minute short
					' of a full day; the border is red for repair jobs and green otherwise, and
					' the fill colour comes from settings.
					lst.Add(New Item With {.Beschriftung = "",
											.DatumVon = row.Item("Datum"),
											.Dauer = TimeSpan.FromMinutes(1439),
											.Gruppe = Nothing,
											.Hintergrund = My.Settings.ProjektÜbersichtProjektColor,
											.Rahmen = IIf(CBool(row.Item("Reparatur")),
														  New SolidColorBrush(Colors.Red),
														  New SolidColorBrush(Colors.Green)),
											.ToolTipText = di
										   })
				End If
			Next

			Return lst

		Catch ex As Exception

			' Any error yields an empty list; the Finally block disposes the connection only if it
			' was not already released after the fill.
			Return New List(Of Item)

		Finally

			If Not IsNothing(objConnection) Then
				objConnection.Dispose()
			End If

		End Try

	End Function

#End Region

#Region "Arbeitseinteilung Woche"

	''' <summary>
	''' Covers pdatStart through pdatStart plus six days and returns one entry per project number
	''' and repair flag, listing resource names per weekday. With the filter on, only rows whose
	''' BauleiterPersNr equals AppSettings.BauleiterNummer are used.
	''' </summary>
	Public Shared Function GetDataReportArbeitseinteilungWocheProjekte(ByVal pdatStart As Date, pbolbolFilterBauleiter As Boolean) As List(Of DataObjects.DataObjectArbeitseinteilungWoche)

		Dim result As New List(Of DataObjects.DataObjectArbeitseinteilungWoche)
		Dim strSQL As String

		' The dates are written into the text as dd.MM.yyyy. Joining on both PrjNr and Reparatur
		' keeps repair and normal jobs under the same number apart, and ordering by BL DESC then
		' Name1 lists BL-flagged staff first within each day and type.
		strSQL = "SELECT Plan_Projektdaten.Datum, Plan_Projektdaten.Nummer, Plan_Projektdaten.Typ, " &
				"Plan_Projektdaten.Reparatur, " &
				" Plan_Projektdaten.BL, Plan_BZP_Projekte.PrjBezeichnung, Plan_BZP_Projekte.Suchbegriff, " &
				 "Plan_BZP_Projekte.BauleiterPersNr, Plan_Projektdaten.PrjNr, Plan_Projektdaten.FM_Index," &
				  " Plan_Projektdaten.GUID, SMitarb_Stammdaten.Name1 " &
				   "FROM Plan_Projektdaten INNER JOIN Plan_BZP_Projekte ON Plan_Projektdaten.PrjNr = Plan_BZP_Projekte.PrjNr" &
				   " AND Plan_Projektdaten.Reparatur = Plan_BZP_Projekte.Reparatur" &
				   " LEFT OUTER JOIN SMitarb_Stammdaten ON Plan_Projektdaten.Nummer = SMitarb_Stammdaten.Nummer " &
				   "WHERE (Plan_Projektdaten.Datum >= '" & pdatStart.ToString("dd.MM.yyyy") &
				  "' AND Plan_Projektdaten.Datum <= '" &
				  DateAdd(DateInterval.Day, 6, pdatStart).ToString("dd.MM.yyyy") & "')" &
				   " AND (Plan_Projektdaten.PrjNr <> '99999999') " &
				   " ORDER BY Plan_Projektdaten.PrjNr, Plan_Projektdaten.Datum, Plan_Projektdaten.Typ, " &
				   "Plan_Projektdaten.BL DESC, SMitarb_Stammdaten.Name1"

		Dim da As SqlClient.SqlDataAdapter
		Dim dtInfo As DataTable

		Dim ds As New DataSet
		Dim objConnection As SqlClient.SqlConnection
		Dim objCommand As SqlClient.SqlCommand

		Try
			objConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
			objCommand = New SqlClient.SqlCommand(strSQL, objConnection)
			da = New SqlClient.SqlDataAdapter

			objConnection.Open()
			da.SelectCommand = objCommand
			da.Fill(ds)
			objConnection.Close()

			objConnection = Nothing

			For Each rowDaten As DataRow In ds.Tables(0).Rows

				Dim bolAdd As Boolean = True

				' Bauleiter Filter anwenden
				If pbolbolFilterBauleiter Then

					' Prüfen ob BAuleiterNummer in Projektdaten hinterlegt ist
					If IsDBNull(rowDaten.Item("BauleiterPersNr")) Then
						bolAdd = False
					Else

						' When filtering, rows without BauleiterPersNr are dropped, and any other
						' value must equal the configured number.
						If rowDaten.Item("BauleiterPersNr") <> AppSettings.BauleiterNummer Then
							bolAdd = False
						End If

					End If

				End If

				If bolAdd = True Then

					Dim strPrjNr As String = rowDaten.Item("PrjNr")
					Dim boolRep As Boolean = rowDaten.Item("Reparatur")

					Dim strSuchbegriff As String = String.Empty
					' Find-or-create keyed on project number and repair flag; Suchbegriff is taken
					' from the first row seen for that pair, and p then fetches the entry whether
					' it is new or existing.
					Dim res As DataObjects.DataObjectArbeitseinteilungWoche = result.Find(Function(lw) lw.Name = strPrjNr And lw.Reparatur = boolRep)
					If IsNothing(res) Then
						If Not IsDBNull(rowDaten.Item("Suchbegriff")) Then
							strSuchbegriff = rowDaten.Item("Suchbegriff")
						End If

						result.Add(New DataObjects.DataObjectArbeitseinteilungWoche With {
								.Name = strPrjNr,
								.Reparatur = boolRep,
								.Suchbegriff = strSuchbegriff,
								.ResourcenMo = New List(Of String),
								.ResourcenDi = New List(Of String),
								.ResourcenMi = New List(Of String),
								.ResourcenDo = New List(Of String),
								.ResourcenFr = New List(Of String),
								.ResourcenSa = New List(Of String)
												   })
					End If
					Dim p As DataObjects.DataObjectArbeitseinteilungWoche = result.Find(Function(lw) lw.Name = strPrjNr And lw.Reparatur = boolRep)

					Dim strResource As String = String.Empty

					' Typ chooses which lookup list resolves the resource name, and staff get "
					' (BL)" when the row's BL flag is set. An unmatched number leaves strResource
					' empty, so the row adds nothing.
					Select Case rowDaten.Item("Typ")

						Case ResourceTyp.Mitarbeiter

							Dim ma As DataObjects.DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(lw) lw.Nummer = rowDaten.Item("Nummer"))

							If Not IsNothing(ma) Then
								strResource = ma.Name1
								If CBool(rowDaten.Item("BL")) Then
									strResource &= " (BL)"
								End If
							End If

						Case ResourceTyp.Fahrzeug

							Dim fw As DataObjects.DataObjectFahrzeugMaschine = AppSettings.Fahrzeuge.Find(Function(lw) lw.FM_Index = rowDaten.Item("FM_Index"))
							If Not IsNothing(fw) Then
								strResource = fw.Bezeichnung
							End If

						Case ResourceTyp.Maschine

							Dim mas As DataObjects.DataObjectFahrzeugMaschine = AppSettings.Maschinen.Find(Function(lw) lw.FM_Index = rowDaten.Item("FM_Index"))
							If Not IsNothing(mas) Then
								strResource = mas.Bezeichnung
							End If

					End Select

					If Not String.IsNullOrEmpty(strResource) Then

						' Weekday with vbSunday gives 1 for Sunday through 7 for Saturday, which
						' matches the FirstDayOfWeek values Monday = 2 to Saturday = 7. A
						' Wednesday date gives 4 and goes to ResourcenMi, while Sunday (1) matches
						' no case and is not listed.
						Select Case Weekday(CDate(rowDaten.Item("Datum")), vbSunday)

							Case FirstDayOfWeek.Monday
								p.ResourcenMo.Add(strResource)
							Case FirstDayOfWeek.Tuesday
								p.ResourcenDi.Add(strResource)
							Case FirstDayOfWeek.Wednesday
								p.ResourcenMi.Add(strResource)
							Case FirstDayOfWeek.Thursday
								p.ResourcenDo.Add(strResource)
							Case FirstDayOfWeek.Friday
								p.ResourcenFr.Add(strResource)
							Case FirstDayOfWeek.Saturday
								p.ResourcenSa.Add(strResource)
						End Select

					End If
				End If

			Next

		Catch ex As Exception

			' On error the caller gets an empty list rather than partial results.
			Dim lstTemp As New List(Of DataObjects.DataObjectArbeitseinteilungWoche)
			Return lstTemp

		Finally

			If Not IsNothing(objConnection) Then
				objConnection.Dispose()
			End If

		End Try

		Return result

	End Function

#End Region

End Class
End Namespace
