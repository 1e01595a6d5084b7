' Recalculates the dates of one project's construction phases from their predecessors and fills
' three charts on the main window: monthly staff utilisation over six months, effort per project
' type in the visible schedule range, and a planned-versus-free doughnut. ReCalc edits the phases
' in AppSettings.ProjektÜbersichtBauphasen in place, and the six-month and project-type charts
' read that same list, so they show recalculated dates only after ReCalc has run. Wage data sync
' runs on a background worker. A wait panel is shown or hidden with a forced layout pass so its
' text appears before the caller continues.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Charting
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports DataObjects
Imports Telerik.Windows.Controls.ScheduleView
Imports TelerikNavigation = Telerik.Windows.Controls.Navigation

Partial Public Class Main
	Inherits Window

	''' <summary>
	''' Wait overlay switched by InfoPanel; txbInfoText below carries its message.
	''' </summary>
	Friend WithEvents borWait As System.Windows.Controls.Border
	Friend WithEvents txbInfoText As System.Windows.Controls.TextBlock
	''' <summary>
	''' Doughnut filled by SetChartDataAuslastungBeobachtungszeitraum with a single percentage and
	''' its remainder.
	''' </summary>
	Friend WithEvents radchartMitarbeiterAuslastungZeitraum As Telerik.Windows.Controls.RadChart
	Friend WithEvents radchartMitarbeiterAuslastung6Monate As Telerik.Windows.Controls.RadChart
	Friend WithEvents radchartProjektarten As Telerik.Windows.Controls.RadChart


#Region "Berechnen"


	''' <summary>
	''' Phases are handled in list order and a predecessor is read with whatever Ende it holds at
	''' that moment, so in a chain the list order decides whether a successor sees its predecessor's
	''' new or old end date.
	''' </summary>
	Public Sub ReCalc(pstrPrjNr As String, pbolReparatur As Boolean)
		Try
			Dim tmpProjektAuswahl As DataObjects.ProjektAuswahl
			Dim tmpDate As Date
			Dim tmpStr As String

			For Each tmpBphase As Bauphase In AppSettings.ProjektÜbersichtBauphasen
				If tmpBphase.PrjNr = pstrPrjNr Then
					' True only when both flags agree: with pbolReparatur False only phases with
					' Reparatur False are recalculated, with True only repair phases.
					If (pbolReparatur And tmpBphase.Reparatur) Or Not pbolReparatur And Not tmpBphase.Reparatur Then
						tmpStr = ""
						' Phases without a predecessor keep their Beginn; they only get Ende and
						' Aufwand recomputed and their predecessor name cleared.
						If tmpBphase.VorgängerBauphase > 0 Then
							Dim bolIsFound As Boolean = False
							For Each tmpBphaseVorgänger As Bauphase In AppSettings.ProjektÜbersichtBauphasen
								' The predecessor must have the same number, project and repair
								' flag; the first match wins because of Exit For.
								If tmpBphaseVorgänger.Bauphase = tmpBphase.VorgängerBauphase AndAlso tmpBphaseVorgänger.PrjNr = pstrPrjNr Then
									If (pbolReparatur And tmpBphaseVorgänger.Reparatur) Or Not pbolReparatur And Not tmpBphaseVorgänger.Reparatur Then
										bolIsFound = True
										tmpStr = tmpBphaseVorgänger.Bezeichnung
										tmpDate = tmpBphaseVorgänger.Ende
										' The successor starts the day after the predecessor ends;
										' a date before 1.1.2000, e.g. from an unset Date whose
										' default is 1.1.0001, is flagged and replaced by today.
										tmpDate = DateAdd(DateInterval.Day, 1, tmpDate)
										If tmpDate < New Date(2000, 1, 1) Then
											tmpBphase.Bemerkung = "ungültiger Beginn der Bauphase, bitte prüfen!!!"
											tmpDate = Today
										End If
										' Saturday moves on two days and Sunday one, so both land
										' on Monday. The holiday check then runs on the resulting
										' date.
										If Weekday(tmpDate, FirstDayOfWeek.Sunday) = vbSaturday Then
											tmpDate = DateAdd(DateInterval.Day, 2, tmpDate)
										ElseIf Weekday(tmpDate, FirstDayOfWeek.Sunday) = vbSunday Then
											tmpDate = DateAdd(DateInterval.Day, 1, tmpDate)
										End If
										Dim strFeiertagBezeichnung As String = ""
										' Only here, for the predecessor-derived start, is a
										' holiday replaced via GetArbeitsTagNachFeiertag; the
										' Verzug steps below skip weekends but not holidays.
										If PlanBZPData.IsFeiertag(tmpDate, strFeiertagBezeichnung) Then
											tmpDate = BZPData.ProjektData.GetArbeitsTagNachFeiertag(tmpDate)
										End If
										Exit For
									End If
								End If
							Next
							' Without a matching predecessor the link is removed, a remark is
							' stored and the start falls back to today, after which Verzug is
							' still applied.
							If Not bolIsFound Then
								tmpBphase.VorgängerBauphase = 0
								tmpBphase.VorgängerBauphaseBezeichnung = ""
								tmpBphase.Bemerkung = "Vorgängerbauphase unbekannt, bitte prüfen!!!"
								tmpDate = Today
							End If
							If tmpBphase.Verzug <> 0 Then
								' Verzug counts working days in either direction, jumping
								' weekends: Friday with Verzug 1 goes to Saturday, then +2 to
								' Monday; Monday with Verzug -1 goes to Sunday, then -2 to Friday.
								For intCount As Integer = 0 To Math.Abs(tmpBphase.Verzug) - 1
									If tmpBphase.Verzug > 0 Then
										tmpDate = DateAdd(DateInterval.Day, 1, tmpDate)
										If Weekday(tmpDate, FirstDayOfWeek.Sunday) = vbSaturday Then
											tmpDate = DateAdd(DateInterval.Day, 2, tmpDate)
										ElseIf Weekday(tmpDate, FirstDayOfWeek.Sunday) = vbSunday Then
											tmpDate = DateAdd(DateInterval.Day, 1, tmpDate)
										End If
									Else
										tmpDate = DateAdd(DateInterval.Day, -1, tmpDate)
										If Weekday(tmpDate, FirstDayOfWeek.Sunday) = vbSaturday Then
											tmpDate = DateAdd(DateInterval.Day, -1, tmpDate)
										ElseIf Weekday(tmpDate, FirstDayOfWeek.Sunday) = vbSunday Then
											tmpDate = DateAdd(DateInterval.Day, -2, tmpDate)
										End If
									End If
								Next
							End If
							tmpBphase.Beginn = tmpDate
						End If
						tmpBphase.VorgängerBauphaseBezeichnung = tmpStr
						' Ende comes from Beginn, Dauer and SamstagArbeit; Aufwand is person-days,
						' e.g. Dauer 5 with 3 workers gives 15.
						tmpBphase.Ende = DateTimeFunctions.DateBauphaseEnde(tmpBphase.Beginn, tmpBphase.Dauer, tmpBphase.SamstagArbeit)
						tmpBphase.Aufwand = tmpBphase.Dauer * tmpBphase.MitarbeiterAnzahl
					End If
				End If
			Next
			' After the loop the project's selection entry gets BauphaseFirst and BauphaseLast set
			' to 1.1.2000; a project with no selection entry is left untouched.
			tmpProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(x)
																	Return x.PrjNr = pstrPrjNr
																End Function)
			If Not IsNothing(tmpProjektAuswahl) Then
				tmpProjektAuswahl.BauphaseFirst = New Date(2000, 1, 1)
				tmpProjektAuswahl.BauphaseLast = New Date(2000, 1, 1)
			End If
		Catch ex As Exception
			' Errors are only shown, not rethrown, so phases processed before the failure keep
			' their new values.
			MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.ReCalc()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub


#End Region

#Region "Methoden der Projektübersicht"


	''' <summary>
	''' Stepping CurrentDate back a day, forcing layout and stepping forward again leaves the date
	''' unchanged while making the schedule view lay itself out for it anew.
	''' </summary>
	Private Sub RefreshAuslastungTagHeader()
		With Me.radSchedProjektÜbersicht
			.CurrentDate = DateAdd(DateInterval.Day, -1, .CurrentDate)
			.UpdateLayout()
			.CurrentDate = DateAdd(DateInterval.Day, 1, .CurrentDate)
		End With
	End Sub


	Private Sub ScrollProjektInToVisibleView(pstrPrjNr As String)

		Try

			' Scrolling is deferred: the number is kept in a field and the LayoutUpdated handler
			' picks it up on the next layout pass of the schedule view.
			Me._strPrjNrBringIntoView = pstrPrjNr
			AddHandler radSchedProjektÜbersicht.LayoutUpdated, AddressOf Event_radSchedProjektÜbersicht_LayoutUpdated

		Catch ex As Exception
			MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.ScrollProjektInToVisibleView()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub


	''' <summary>
	''' Counts, per month from the current month through five months on, the rows found for each
	''' phase's working days, then turns each count into a percentage of weekdays times staff.
	''' </summary>
	Private Sub SetChartDataAuslastung6Monate()
		' Max. Mitarbeiter Anzahl * Wochentage des Monats = kann Max. von 100% sein
		Try
			Dim intMonatNumberFirst As Integer = 0
			' E.g. today 17.03 gives 01.03 as first day; adding six months and subtracting one day
			' gives 31.08 as last day.
			Dim datFirstMonatDate As Date = New Date(DatePart(DateInterval.Year, Date.Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), DatePart(DateInterval.Month, Date.Today, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), 1)
			Dim intFirstMonatNumber As Integer = DatePart(DateInterval.Month, datFirstMonatDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
			Dim datSub6MonateEnd As Date = DateAdd(DateInterval.Month, 6, datFirstMonatDate)
			Dim intMonate(5) As Integer
			Dim strMonate() As String = {"", "", "", "", "", ""}
			datSub6MonateEnd = DateAdd(DateInterval.Day, -1, datSub6MonateEnd)

			strMonate(0) = DateTimeFunctions.GetMonatName(datFirstMonatDate, True)
			strMonate(1) = DateTimeFunctions.GetMonatName(DateAdd(DateInterval.Month, 1, datFirstMonatDate), True)
			strMonate(2) = DateTimeFunctions.GetMonatName(DateAdd(DateInterval.Month, 2, datFirstMonatDate), True)
			strMonate(3) = DateTimeFunctions.GetMonatName(DateAdd(DateInterval.Month, 3, datFirstMonatDate), True)
			strMonate(4) = DateTimeFunctions.GetMonatName(DateAdd(DateInterval.Month, 4, datFirstMonatDate), True)
			strMonate(5) = DateTimeFunctions.GetMonatName(DateAdd(DateInterval.Month, 5, datFirstMonatDate), True)


			Dim strErr As String = ""
			Dim tblBauphasen As DataSet = PlanBZPData.GetDataProjektDatenZeitraum(strErr, "", False, datFirstMonatDate, datSub6MonateEnd, True, True)

			Dim datAktuell As Date
			For Each bp As Bauphase In AppSettings.ProjektÜbersichtBauphasen
				' alle Bauphasen prüfen
				If (bp.Ende >= datFirstMonatDate) And (bp.Beginn <= datSub6MonateEnd) Then
					datAktuell = If(bp.Beginn < datFirstMonatDate, datFirstMonatDate, bp.Beginn)
					Do While datAktuell <= bp.Ende
						' Saturdays, Sundays and holidays are not counted.
						If Not Weekday(datAktuell, FirstDayOfWeek.Sunday) = vbSaturday AndAlso Not Weekday(datAktuell, FirstDayOfWeek.Sunday) = vbSunday AndAlso Not PlanBZPData.IsFeiertag(datAktuell, "") Then
							Dim intMonatNumber As Integer = DatePart(DateInterval.Month, datAktuell, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
							' Month offset from the first month, wrapping at year end: first month
							' 11, day in February gives 2 - 11 = -9, plus 12 = 3.
							Dim intMonatIndex As Integer = intMonatNumber - intFirstMonatNumber
							If intMonatIndex < 0 Then intMonatIndex = intMonatIndex + 12 ' Jahreswechsel
							' Days past the window, e.g. October when the first month is March
							' (offset 7), fall outside 0 to 5 and are dropped.
							If (intMonatIndex >= intMonate.GetLowerBound(0)) AndAlso (intMonatIndex <= intMonate.GetUpperBound(0)) Then
								' alle Bauphasen suchen deren Beginn vor dem Beginn des ersten Monates liegen und vor dem Ende des betreffenden Monates
								Dim drsDetails() As DataRow = tblBauphasen.Tables(0).Select("BZPGUID = '" & bp.URL & "' AND Typ = " & intMonatNumberFirst.ToString & " AND Datum = '" & datAktuell.ToString("dd.MM.yyyy") & "'")
								' prüfen ob Bauphase in betriffenden Monat beginnt und addieren
								If drsDetails.Length > 0 Then intMonate(intMonatIndex) += drsDetails.Length
							Else
							End If
						End If

						datAktuell = DateAdd(DateInterval.Day, 1, datAktuell)
					Loop
				End If
			Next

			' Divisor staff: the employee count, else the company default, else 1, so staff never
			' makes the divisor zero.
			Dim intMitarbeiterAnzahl As Integer = 0
			' Wochentage in den Monaten betrachten
			If AppSettings.Mitarbeiter.Count > 0 Then
				intMitarbeiterAnzahl = AppSettings.Mitarbeiter.Count
			Else
				intMitarbeiterAnzahl = AppSettings.EinstellungenFirma.MitarbeiterAnzahlDefault
				If intMitarbeiterAnzahl = 0 Then intMitarbeiterAnzahl = 1
			End If
			' The division yields a Double that is rounded into the Integer slot: 30 counts over
			' 21 weekdays and 2 staff gives 3000 / 42 = 71.43, stored as 71.
			intMonate(0) = intMonate(0) * 100 / (DateTimeFunctions.GetWochentageMonat(datFirstMonatDate) * intMitarbeiterAnzahl)
			intMonate(1) = intMonate(1) * 100 / (DateTimeFunctions.GetWochentageMonat(DateAdd(DateInterval.Month, 1, datFirstMonatDate)) * intMitarbeiterAnzahl)
			intMonate(2) = intMonate(2) * 100 / (DateTimeFunctions.GetWochentageMonat(DateAdd(DateInterval.Month, 2, datFirstMonatDate)) * intMitarbeiterAnzahl)
			intMonate(3) = intMonate(3) * 100 / (DateTimeFunctions.GetWochentageMonat(DateAdd(DateInterval.Month, 3, datFirstMonatDate)) * intMitarbeiterAnzahl)
			intMonate(4) = intMonate(4) * 100 / (DateTimeFunctions.GetWochentageMonat(DateAdd(DateInterval.Month, 4, datFirstMonatDate)) * intMitarbeiterAnzahl)
			intMonate(5) = intMonate(5) * 100 / (DateTimeFunctions.GetWochentageMonat(DateAdd(DateInterval.Month, 5, datFirstMonatDate)) * intMitarbeiterAnzahl)

			With Me.radchartMitarbeiterAuslastung6Monate

				.SeriesMappings.Clear()

				' The six percentages in month order become the chart data.
				.ItemsSource = New Integer() {intMonate(0), intMonate(1), intMonate(2), intMonate(3), intMonate(4), intMonate(5)}

				.DefaultSeriesDefinition.LegendDisplayMode = Telerik.Windows.Controls.Charting.LegendDisplayMode.SeriesLabel
				.DefaultView.ChartLegend.UseAutoGeneratedItems = True
				.DefaultView.ChartLegendPosition = System.Windows.Controls.Dock.Bottom

				.DefaultView.ChartTitle.Content = "Mitarbeiterauslastung (%) " & datFirstMonatDate.ToString("dd.MM.yy") & " - " & datSub6MonateEnd.ToString("dd.MM.yy")
				.DefaultView.ChartLegend.Header = ""

				Dim intLegendItemsCount As Integer = .DefaultView.ChartLegend.Items.Count
				Dim objItemsSource As IEnumerable = .DefaultView.ChartLegend.ItemsSource

				' The layout pass lets the legend build its items before they are relabelled with
				' month names; items past the sixth keep their labels.
				.UpdateLayout()

				If .DefaultView.ChartLegend.HasItems Then
					Dim index As Integer = 1
					For Each item As ChartLegendItem In .DefaultView.ChartLegend.ItemsSource
						Select Case index
							Case 1
								item.Label = strMonate(0)
							Case 2
								item.Label = strMonate(1)
							Case 3
								item.Label = strMonate(2)
							Case 4
								item.Label = strMonate(3)
							Case 5
								item.Label = strMonate(4)
							Case 6
								item.Label = strMonate(5)
						End Select
						index += 1
					Next
				End If

			End With

		Catch ex As Exception
			MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetChartDataAuslastung6Monate()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub


	''' <summary>
	''' Sums effort per project type for phases overlapping the schedule's visible range; each phase
	''' adds its full Dauer times staff, not only the part inside the range.
	''' </summary>
	Private Sub SetChartDataAuswerungProjektArten()
		' Auswertung über alle eingeblendeten Projekte

		Try
			If IsNothing(AppSettings.ProjektÜbersichtBauphasen) Then Exit Sub

			Dim datBasis As Date = Me.radSchedProjektÜbersicht.VisibleRange.Start
			' The day before VisibleRange.End serves as the last day, both for the overlap test
			' and the chart title.
			Dim datBasisEnd As Date = DateAdd(DateInterval.Day, -1, Me.radSchedProjektÜbersicht.VisibleRange.End)

			Dim lstProjektArten As New List(Of ProjektArt)
			' Bucket for PA_Index 0, grey; it is removed again below if no phase added effort to
			' it.
			lstProjektArten.Add(New ProjektArt With {.PA_Index = 0, .Bezeichnung = "keine Zuord.", .Aufwand = 0, .MediaBrush = New SolidColorBrush(Colors.Gray)})

			For Each bp As Bauphase In AppSettings.ProjektÜbersichtBauphasen
				' prüfen ob Bauphase im Bereich
				If bp.Ende < datBasis Or bp.Beginn > datBasisEnd Then Continue For
				Dim prjArt As ProjektArt = lstProjektArten.Find(Function(x) x.PA_Index = bp.PA_Index)
				If IsNothing(prjArt) Then
					' A type is added on first use as a copy, so accumulating Aufwand leaves
					' AppSettings.ProjektArten unchanged; a PA_Index not found there has its
					' effort dropped.
					Dim tmpProjektArt As ProjektArt = AppSettings.ProjektArten.Find(Function(x) x.PA_Index = bp.PA_Index)
					If Not IsNothing(tmpProjektArt) Then
						lstProjektArten.Add(New ProjektArt With {.PA_Index = tmpProjektArt.PA_Index, .Bezeichnung = tmpProjektArt.Bezeichnung, .Aufwand = 0, .MediaBrush = tmpProjektArt.MediaBrush})
						prjArt = lstProjektArten.Find(Function(x) x.PA_Index = bp.PA_Index)
					End If
				End If
				If Not IsNothing(prjArt) Then prjArt.Aufwand += (bp.Dauer * bp.MitarbeiterAnzahl)
			Next

			Dim tmpPrjArt As ProjektArt = lstProjektArten.Find(Function(x) x.PA_Index = 0)
			If tmpPrjArt.Aufwand = 0 Then lstProjektArten.Remove(tmpPrjArt) ' Eintrag entfernen

			' Chart befüllen und confgurieren
			Dim strLegende(lstProjektArten.Count - 1) As String
			' Values and labels follow the list order, i.e. the order in which types were first
			' met, behind the grey bucket if kept.
			Dim intAmounts(lstProjektArten.Count - 1) As Integer
			Dim intCount As Integer = 0
			For Each tmpPA As ProjektArt In lstProjektArten
				strLegende(intCount) = tmpPA.Bezeichnung
				intAmounts(intCount) = tmpPA.Aufwand
				intCount += 1
			Next

			With Me.radchartProjektarten

				.SeriesMappings.Clear()
				.ItemsSource = intAmounts

				.DefaultSeriesDefinition.LegendDisplayMode = Telerik.Windows.Controls.Charting.LegendDisplayMode.SeriesLabel
				.DefaultView.ChartLegend.UseAutoGeneratedItems = True
				.DefaultView.ChartLegendPosition = System.Windows.Controls.Dock.Bottom

				.DefaultView.ChartTitle.Content = "Projektarten Aufwand (Mitarbeiter x Dauer) " & datBasis.ToString("dd.MM.yy") & " - " & datBasisEnd.ToString("dd.MM.yy")
				.DefaultView.ChartLegend.Header = ""

				' make ChartLegendItem does not appear in the ChartLegend automatically, we also have to add it to the Items collection.
				' Set the UseAutoGeneratedItems property to false when custom generated ChartLegendItems are added to the ChartLegend.
				.DefaultView.ChartLegend.UseAutoGeneratedItems = False
				' Clear auto-generated palette brushes and legend items:
				.DefaultView.ChartArea.PaletteBrushes.Clear()
				' Brushes and legend items are added in the same order as the values, so each
				' value gets its type's colour and label.
				.DefaultView.ChartLegend.Items.Clear()
				' Fields that will be used in the ChartLegendItems:
				For Each pf As ProjektArt In lstProjektArten
					.DefaultView.ChartArea.PaletteBrushes.Add(pf.MediaBrush)
					.DefaultView.ChartLegend.Items.Add(New ChartLegendItem With {.Label = pf.Bezeichnung, .MarkerFill = pf.MediaBrush})
				Next

				Dim intLegendItemsCount As Integer = .DefaultView.ChartLegend.Items.Count
				Dim objItemsSource As IEnumerable = .DefaultView.ChartLegend.ItemsSource

			End With

		Catch ex As Exception
			MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetChartDataAuswerungProjektArten()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub


	''' <summary>
	''' Builds a two-row table: planned percent and the remainder, clamped at zero, e.g. 65 gives 65
	''' and 35, 120 gives 120 and 0.
	''' </summary>
	Private Sub SetChartDataAuslastungBeobachtungszeitraum(pintAuslastungProzent As Integer, Optional pstrChartTitle As String = "")
		Try
			Me.radchartMitarbeiterAuslastungZeitraum.SeriesMappings.Clear()

			Dim total As DataTable
			total = New DataTable
			Dim column As DataColumn = New DataColumn("Value")
			column.DataType = GetType(Integer)
			total.Columns.Add(column)
			column = New DataColumn("Auslastung")
			column.DataType = GetType(String)
			total.Columns.Add(column)
			total.Rows.Add(pintAuslastungProzent, "verplant")
			Dim intFreiKapazitaet As Integer = 100 - pintAuslastungProzent
			If intFreiKapazitaet < 0 Then intFreiKapazitaet = 0
			total.Rows.Add(intFreiKapazitaet, "verfügbar")

			' The doughnut takes its values from column Value and its legend labels from column
			' Auslastung.
			Dim seriesMapping As Telerik.Windows.Controls.Charting.SeriesMapping = New Telerik.Windows.Controls.Charting.SeriesMapping()
			seriesMapping.SeriesDefinition = New Telerik.Windows.Controls.Charting.DoughnutSeriesDefinition
			seriesMapping.LegendLabel = "Legende:"
			Me.radchartMitarbeiterAuslastungZeitraum.SeriesMappings.Add(seriesMapping)

			Dim itemMapping As Telerik.Windows.Controls.Charting.ItemMapping = New Telerik.Windows.Controls.Charting.ItemMapping()
			itemMapping.DataPointMember = Telerik.Windows.Controls.Charting.DataPointMember.YValue
			itemMapping.FieldName = "Value"
			seriesMapping.ItemMappings.Add(itemMapping)

			itemMapping = New Telerik.Windows.Controls.Charting.ItemMapping()
			itemMapping.DataPointMember = Telerik.Windows.Controls.Charting.DataPointMember.LegendLabel
			itemMapping.FieldName = "Auslastung"
			seriesMapping.ItemMappings.Add(itemMapping)

			Me.radchartMitarbeiterAuslastungZeitraum.ItemsSource = total

			Me.radchartMitarbeiterAuslastungZeitraum.DefaultView.ChartLegend.Header = "Legende:"
			Me.radchartMitarbeiterAuslastungZeitraum.DefaultView.ChartTitle.Content = pstrChartTitle

		Catch ex As Exception
			MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.SetChartDataAuslastungBeobachtungszeitraum()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub


#End Region

#Region "Lohndaten auffrischen"

	''' <summary>
	''' Runs on the worker thread; the sync is started only if the sender really is a
	''' BackgroundWorker.
	''' </summary>
	Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs)
		Try
			Dim bw As BackgroundWorker = TryCast(sender, BackgroundWorker)
			' Start the time-consuming operation
			If Not bw Is Nothing Then CommonPlanBZP.Classes.FusionManager.SynchroVelvelorNachkalkulation()
		Catch ex As Exception
			' The message box is owned by the window, so it is shown through the window's
			' Dispatcher on the UI thread.
			Me.Dispatcher.Invoke(New Action(Sub() MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.bw_DoWork", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)))
		End Try
	End Sub

	Private Sub bw_Completed(sender As Object, e As RunWorkerCompletedEventArgs)
	End Sub


	Private Sub StartBGWVelvelorLohnwerte()
		Try
			' RunWorkerAsync throws InvalidOperationException while the worker is busy, so a start
			' request during a running sync is ignored.
			If Not Me._backgroundWorker.IsBusy Then Me._backgroundWorker.RunWorkerAsync()
		Catch ex As Exception
			MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.StartBGWVelvelorLohnwerte()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub


#End Region

#Region "Info Panel"

	''' <summary>
	''' Visibility and text are set first; the synchronous Invoke at Background priority waits until
	''' higher-priority dispatcher work such as rendering has run, so the panel appears even if the
	''' caller then blocks the UI thread.
	''' </summary>
	Public Sub InfoPanel(pstrInfoText As String, Optional pbolActivate As Boolean = True)
		With Me.borWait
			.Visibility = IIf(pbolActivate, Visibility.Visible, Visibility.Collapsed)
			Me.txbInfoText.Text = pstrInfoText
			.Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), System.Windows.Threading.DispatcherPriority.Background, Nothing)
		End With
	End Sub

	''' <summary>
	''' Forces a layout pass on the wait overlay from within the dispatcher call made by InfoPanel.
	''' </summary>
	Private Sub RefreshInfoText()
		Me.borWait.UpdateLayout()
	End Sub

#End Region


End Class
