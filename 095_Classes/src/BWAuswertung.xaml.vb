' Shows monthly business-analysis records (BWA objects) in a grid, lets the user edit the selected
' month and saves the records that changed. Data comes in through GetData, or GetDataDemo in demo
' mode, which runs when Main.SetBWAData is raised; that handler is attached on Loaded and detached
' on Unloaded. Both loaders bind the grid to the shared AppSettings.BWA list, clear every Update
' flag and check every record. Records flagged Update are written through BWARepository on OK, or
' on Unloaded after a prompt, and demo mode never writes. A dropdown charts cost per productive
' hour over the checked months, and a button sums booked hours for the selected month.
Imports System.ComponentModel
Imports System.Windows
Imports Telerik.Charting
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ChartView
Imports Telerik.Windows.Controls.DragDrop
Imports Classes.DataClasses
Imports Common.VB.Dialogs

Partial Public Class BWAuswertung
#Region "Tooltips"
    ''' <summary>
    ''' Tooltip text for the same formula LoadChartProdStdAuswertungZeitraum computes: the sum of
    ''' the five amounts divided by the productive hours.
    ''' </summary>
    Public Const ToolTipKostenProduktiveStunden As String = "   Gesamtkosten" + vbCrLf _
                                                          + " + neutraler Aufwand" + vbCrLf _
                                                          + " + neutraler Ertrag" + vbCrLf _
                                                          + " + sonst. Erlöse" + vbCrLf _
                                                          + " + kalk. Kosten" + vbCrLf _
                                                          + "=======================" + vbCrLf _
                                                          + " / produktive Stunden " + vbCrLf _
                                                          + "=======================" + vbCrLf _
                                                          + " = Kosten produktive Stunden"
#End Region
#Region "Properties"

#End Region
#Region "Methods"
    ''' <summary>
    ''' Outside demo mode this saves every record flagged Update. Any error is shown in a message
    ''' box instead of being raised.
    ''' </summary>
    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not AppSettings.DemoModus Then
                SaveBWAData()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' The selected BWA becomes the DataContext of the layout grid, so the edit fields show that
    ''' month. A null selection keeps the old context; only SetItemSource(True) clears it.
    ''' </summary>
    Private Sub Event_radgrdBWA_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles radgrdBWA.SelectionChanged
        Try
            If Not IsNothing(radgrdBWA.SelectedItem) Then
                grdLayoutRoot.DataContext = radgrdBWA.SelectedItem
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' One handler serves every numeric edit field. Rebinding the grid when a field loses focus
    ''' makes the rows show the value just typed.
    ''' </summary>
    Private Sub Event_radnumErlöse_LostFocus(sender As Object, e As RoutedEventArgs) Handles radnumErlöse.LostFocus,
                                                                                          radnumMaterial.LostFocus,
                                                                                          radnumFremdleistung.LostFocus,
                                                                                          radnumKostenMaschinen.LostFocus,
                                                                                          radnumKostenGesamt.LostFocus,
                                                                                          radnumAufwandNeutral.LostFocus,
                                                                                          radnumErtragNeutral.LostFocus,
                                                                                          radnumErlösSonstige.LostFocus,
                                                                                          radnumKostenKalk.LostFocus,
                                                                                          radnumStundenProduktiv.LostFocus
        radgrdBWA.Rebind()
    End Sub
    ''' <summary>
    ''' Fills the selected month's productive hours from booked post-calculation wage values, but
    ''' only after the user confirms.
    ''' </summary>
    Private Sub Event_radbtnNachKalk_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdBWA.SelectedItem) Then
                Dim objBWA As BWA = DirectCast(radgrdBWA.SelectedItem, BWA)
                ' The range runs from day 1 to the day before the first of the next month. For
                ' example, Monat 2 of a non-leap year gives day 1 to day 28.
                Dim dtmVon As DateTime = New DateTime(objBWA.Jahr, objBWA.Monat, 1)
                Dim dtmBis As DateTime = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, 1, dtmVon))

                Dim pdictParameterValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
                ' The filter uses named parameters whose values come from the dictionary below.
                ' Rows whose PrjNr equals the StdPrjNr value are left out.
                Dim pstrFilter As String = "WHERE (Datum >= @DatumVon AND Datum <= @DatumBis) AND (PrjNr <> @StdPrjNr)"
                pdictParameterValues.Add("DatumVon", dtmVon)
                pdictParameterValues.Add("DatumBis", dtmBis)
                pdictParameterValues.Add("StdPrjNr", "99999999")

                ' Wage values are read from "TblLW" through Application.DataAccess using that
                ' filter.
                Dim lstLohnWerte As List(Of Nachka_Lohnwert) = Nachka_Lohnwert.GetLohnwerte(Application.DataAccess,
                                                                                            pstrFilter,
                                                                                            pdictParameterValues,
                                                                                            "TblLW")
                ' If nothing was booked, an information box is shown and the record stays
                ' unchanged.
                If lstLohnWerte.Count = 0 Then
                    System.Windows.MessageBox.Show("Für diesen Zeitraum liegen keine Lohnwerte aus der Nachkalkulation vor.",
                                                   "Stunden ermitteln...",
                                                   MessageBoxButton.OK,
                                                   MessageBoxImage.Information)
                Else
                    ' Only positive entries count, so zero and negative hours are skipped. For
                    ' example, 8, -2, 0 and 4.5 add up to 12.5.
                    Dim dblStunden As Double = 0
                    For Each objLW In lstLohnWerte
                        For Each dblStd In objLW.StundenListe
                            If dblStd > 0 Then
                                dblStunden = dblStunden + dblStd
                            End If
                        Next
                    Next
                    ' The sum is rounded before it is shown, so the figure the user confirms is
                    ' the one stored.
                    dblStunden = Math.Round(dblStunden, 2)
                    If System.Windows.MessageBox.Show("Insgesamt wurden in diesem Zeitraum:  " + dblStunden.ToString("0.00") + " Stunden verbucht." + vbCrLf _
                                                      + "Wollen Sie diese Wert in die produktiven Stunden der BWA übernehmen?",
                                                      "Stunden aus der Nachkalkualtion ermitteln...",
                                                      MessageBoxButton.YesNo,
                                                      MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        ' The hours are written only when the user answers Yes; No leaves
                        ' ProduktivStunden as it was.
                        objBWA.ProduktivStunden = dblStunden
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Previous and Next share this handler and are told apart by sender. The neighbour is found by
    ''' position in the bound list, which must be a List(Of BWA).
    ''' </summary>
    Private Sub Event_radbtnSkipPrevNext_Click(sender As Object, e As RoutedEventArgs)
        Try
            With radgrdBWA
                If Not IsNothing(.SelectedItem) Then
                    Dim objBWA As BWA = DirectCast(.SelectedItem, BWA)
                    Dim lstBWA As List(Of BWA) = DirectCast(.ItemsSource, List(Of BWA))
                    Dim intIndex As Integer = lstBWA.IndexOf(objBWA)
                    If sender Is radbtnNext Then
                        ' The bounds checks keep the selection on the last or first row instead of
                        ' going past the ends.
                        If intIndex + 1 < lstBWA.Count Then
                            radgrdBWA.SelectedItem = lstBWA(intIndex + 1)
                        End If
                    ElseIf sender Is radbtnPrevious Then
                        If intIndex - 1 >= 0 Then
                            radgrdBWA.SelectedItem = lstBWA(intIndex - 1)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_raddrpProjektinfo_DropDownOpening(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub Event_radbtnAuswertungOK_Click(sender As Object, e As RoutedEventArgs)

    End Sub
    ''' <summary>
    ''' The chart and totals are rebuilt each time the dropdown opens, so they reflect the current
    ''' checkmarks and edits.
    ''' </summary>
    Private Sub Event_raddrpAuswertung_DropDownOpened(sender As Object, e As RoutedEventArgs) Handles raddrpAuswertung.DropDownOpened
        Try
            LoadChartProdStdAuswertungZeitraum()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each record flagged Update. The strMessage variable is passed to every Update call.
    ''' </summary>
    Private Sub SaveBWAData()
        Try
            Dim lstBWA As List(Of BWA) = DirectCast(radgrdBWA.ItemsSource, List(Of BWA))
            ' Only records flagged Update are sent. With none flagged, nothing is written and the
            ' flags are left alone.
            Dim lstChanged As List(Of BWA) = lstBWA.FindAll(Function(fc As BWA) fc.Update)
            If lstChanged.Count > 0 Then
                Dim objRep As BWARepository = New BWARepository(Application.DataAccess)
                Dim strMessage As String = String.Empty
                For Each objBWA In lstChanged
                    objRep.Update(objBWA, strMessage)
                Next
                ' The flags are cleared on AppSettings.BWA, which is the list both loaders bind.
                ' After that, CheckChanges returns False. If an Update call throws, the catch
                ' block skips this reset, so the flags stay set.
                AppSettings.BWA.ForEach(Sub(fc As BWA)
                                            fc.Update = False
                                        End Sub)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' This signature matches the Main.SetBWAData event, so a raise of that event reloads the view.
    ''' </summary>
    Private Sub RefreshData(sender As Object, e As EventArgs)
        Try
            GetData()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Subscribing here lets Main push fresh data into this view while it is loaded.
    ''' </summary>
    Private Sub BWA_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            AddHandler Main.SetBWAData, AddressOf RefreshData
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Before leaving, this offers to save pending edits when not in demo mode. The event handler
    ''' is removed inside the ItemsSource check.
    ''' </summary>
    Private Sub BWA_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        Try
            If Not IsNothing(radgrdBWA.ItemsSource) Then
                If Not AppSettings.DemoModus AndAlso CheckChanges() Then
                    If MessageBox.Show("Sie haben Änderungen vorgenommen." + vbCrLf _
                                       + "Sollen diese jetzt gespeichert werden?",
                                       "prüfe BWA-Daten...",
                                       MessageBoxButton.YesNo,
                                       MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        SaveBWAData()
                    End If
                End If
                RemoveHandler Main.SetBWAData, AddressOf RefreshData
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when any bound record is flagged Update. If an error occurs, the message is
    ''' shown and False is returned, so Unloaded then skips the save prompt.
    ''' </summary>
    Private Function CheckChanges() As Boolean
        Try
            Dim lstBWA As List(Of BWA) = DirectCast(radgrdBWA.ItemsSource, List(Of BWA))
            If lstBWA.FindAll(Function(fc As BWA) fc.Update).Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Demo mode swaps in generated data and returns early, so the steps below run only for real
    ''' data.
    ''' </summary>
    Private Sub GetData()
        Try
            If AppSettings.DemoModus Then
                GetDataDemo()
                Return
            End If


            ' Clearing the flags makes freshly loaded data count as unchanged.
            AppSettings.BWA.ForEach(Sub(fc As BWA)
                                        fc.Update = False
                                    End Sub)

            ' Every month starts checked, so the evaluation covers the whole list until the user
            ' unchecks months.
            AppSettings.BWA.ForEach(Sub(fc As BWA)
                                        fc.IsChecked = True
                                    End Sub)

            With radgrdBWA
                ' With an empty list, the grid keeps whatever ItemsSource it had before.
                If AppSettings.BWA.Count > 0 Then
                    .ItemsSource = AppSettings.BWA
                    .SelectedItem = AppSettings.BWA(0)
                End If
            End With

            ' The tooltips are set on every load along with the data.
            RadToolTipService.SetToolTipContent(lblKostenProduktivStunden, ToolTipKostenProduktiveStunden)
            RadToolTipService.SetToolTipContent(radbtnNachKalk, "ermittelt die verbuchten Stunden aus der Nachkalkulation" + vbCrLf _
                                                              + "für den ausgewählten Monat.")
            RadToolTipService.SetToolTipContent(raddrpAuswertung, "berechnet die Kosten prod. Stunden für einen Zeitraum." + vbCrLf _
                                                                + "Hinweis: zur Definition des Zeitraums nutzen Sie die Auswahl (Häkchen)" + vbCrLf _
                                                                + "in der Ansicht (oben).")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Builds six random records in place of AppSettings.BWA, so later saves and checks work on
    ''' this list.
    ''' </summary>
    Private Sub GetDataDemo()
        Try
            AppSettings.BWA = New List(Of BWA)

            Dim dtmDate As Date = Date.Today
            ' The first record is for today's month, then each loop goes back one month. Month and
            ' year are read from the shifted date, so the year drops correctly. For example,
            ' starting in month 2 gives months 2, 1, 12, 11, 10 and 9, and the last four fall in
            ' the previous year.
            For index = 1 To 6
                AppSettings.BWA.Add(New BWA With {.Erloese = DummyData.GetRandom(150000, 250000),
                                                  .Fremdleistung = DummyData.GetRandom(5000, 10000),
                                                  .Gesamtkosten = DummyData.GetRandom(20000, 30000),
                                                  .Monat = DatePart(DateInterval.Month, dtmDate),
                                                  .Jahr = DatePart(DateInterval.Year, dtmDate),
                                                  .KalkKosten = DummyData.GetRandom(1000, 5000),
                                                  .Maschinenkosten = DummyData.GetRandom(0, 3000),
                                                  .Material = DummyData.GetRandom(10000, 50000),
                                                  .NeutralAufwand = DummyData.GetRandom(0, 2000),
                                                  .NeutralErtrag = DummyData.GetRandom(500, 1500),
                                                  .ProduktivStunden = DummyData.GetRandom(450, 650),
                                                  .SonstigeErloese = DummyData.GetRandom(0, 1000)})
                dtmDate = DateAdd(DateInterval.Month, -1, dtmDate)
            Next

            ' These steps match GetData: no record flagged Update, every record checked, and the
            ' first record selected.
            AppSettings.BWA.ForEach(Sub(fc As BWA)
                                        fc.Update = False
                                    End Sub)

            AppSettings.BWA.ForEach(Sub(fc As BWA)
                                        fc.IsChecked = True
                                    End Sub)

            With radgrdBWA
                If AppSettings.BWA.Count > 0 Then
                    .ItemsSource = AppSettings.BWA
                    .SelectedItem = AppSettings.BWA(0)
                End If
            End With

            RadToolTipService.SetToolTipContent(lblKostenProduktivStunden, ToolTipKostenProduktiveStunden)
            RadToolTipService.SetToolTipContent(radbtnNachKalk, "ermittelt die verbuchten Stunden aus der Nachkalkulation" + vbCrLf _
                                                              + "für den ausgewählten Monat.")
            RadToolTipService.SetToolTipContent(raddrpAuswertung, "berechnet die Kosten prod. Stunden für einen Zeitraum." + vbCrLf _
                                                                + "Hinweis: zur Definition des Zeitraums nutzen Sie die Auswahl (Häkchen)" + vbCrLf _
                                                                + "in der Ansicht (oben).")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Public entry point to bind or unbind the grid. Passing True clears the grid and the edit
    ''' fields. Passing False rebinds to AppSettings.BWA and needs at least one entry, or the index
    ''' access throws into the catch block.
    ''' </summary>
    Public Sub SetItemSource(Optional pbolNoBinding As Boolean = False)
        Try
            With radgrdBWA
                If pbolNoBinding Then
                    radgrdBWA.ItemsSource = Nothing
                Else
                    .ItemsSource = AppSettings.BWA
                    .SelectedItem = AppSettings.BWA(0)
                End If
            End With
            If pbolNoBinding Then
                grdLayoutRoot.DataContext = Nothing
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the bar chart, legend and period totals for the checked months.
    ''' </summary>
    Private Sub LoadChartProdStdAuswertungZeitraum()
        Try
            ' Both host grids are emptied first, so repeated openings do not stack charts or
            ' legends.
            grdChartJahresauswertung.Children.Clear()
            grdChartLegende.Children.Clear()
            Dim lstBWA As List(Of BWA) = DirectCast(radgrdBWA.ItemsSource, List(Of BWA))
            Dim lstChecked = lstBWA.FindAll(Function(fc As BWA) fc.IsChecked)
            ' With no month checked, a hint is shown and the dropdown is closed before returning.
            If lstChecked.Count = 0 Then
                System.Windows.MessageBox.Show("Bitte markieren Sie in der Übersicht die Monate die ausgewertet werden sollen.",
                                               "BWA-Auswertung... ",
                                               MessageBoxButton.OK,
                                               MessageBoxImage.Information)
                raddrpAuswertung.IsOpen = False
                Return
            End If

            Dim chart As RadCartesianChart = New RadCartesianChart()
            chart.Palette = ChartPalettes.VisualStudio2013

            Dim horizontalAxis As CategoricalAxis = New CategoricalAxis()
            Dim verticalAxis As LinearAxis = New LinearAxis()

            ' Assign the horizontal and vertical axes to the chart. 
            chart.HorizontalAxis = horizontalAxis
            With chart.HorizontalAxis
                .FontSize = 11
                .LabelFitMode = AxisLabelFitMode.MultiLine
            End With
            chart.VerticalAxis = verticalAxis
            Dim majorGridLines = New CartesianChartGrid()
            chart.Grid = majorGridLines
            chart.Grid.MajorLinesVisibility = GridLineVisibility.XY

            ' Add a barseries. 
            Dim barSeries1 As BarSeries = New BarSeries()
            Dim legend As SeriesLegendSettings = New SeriesLegendSettings() With {.Title = "Kosten/Std."}
            barSeries1.LegendSettings = legend

            ' Fill the data points. 
            Dim intCount As Integer = 0
            Dim strFaulty As String = String.Empty
            ' Only months with a positive KostenProduktivStunden become bars, each labelled with
            ' the month above the year. The other months are collected in strFaulty by
            ' MonatDisplay.
            For Each objBWA In lstChecked
                If objBWA.KostenProduktivStunden > 0 Then
                    intCount = intCount + 1
                    barSeries1.DataPoints.Add(New CategoricalDataPoint() _
                                              With {.Category = objBWA.Monat.ToString() + vbCrLf + objBWA.Jahr.ToString(),
                                                    .Value = objBWA.KostenProduktivStunden})
                Else
                    strFaulty = strFaulty + objBWA.MonatDisplay + vbCrLf
                End If
            Next
            If Not String.IsNullOrEmpty(strFaulty) Then
            End If
            chart.Series.Add(barSeries1)
            grdChartJahresauswertung.Children.Add(chart)
            ' The legend takes its items from the chart's LegendItems, so it shows the series
            ' legend title.
            Dim myLegend As New RadLegend With {.VerticalAlignment = VerticalAlignment.Center}
            myLegend.Items = chart.LegendItems
            grdChartLegende.Children.Add(myLegend)
            ' The totals cover all checked months, including those left out of the chart.
            lblAuswertungGesamtkosten.Content = lstChecked.Sum(Function(fc As BWA) fc.Gesamtkosten).ToString("#,##0") + " €"
            lblAuswertungAufwandNeutral.Content = lstChecked.Sum(Function(fc As BWA) fc.NeutralAufwand).ToString("#,##0") + " €"
            lblAuswertungErtragNeutral.Content = lstChecked.Sum(Function(fc As BWA) fc.NeutralErtrag).ToString("#,##0") + " €"
            lblAuswertungErlöseSonstige.Content = lstChecked.Sum(Function(fc As BWA) fc.SonstigeErloese).ToString("#,##0") + " €"
            lblAuswertungKostenKalk.Content = lstChecked.Sum(Function(fc As BWA) fc.KalkKosten).ToString("#,##0") + " €"
            lblAuswertungStundenProd.Content = lstChecked.Sum(Function(fc As BWA) fc.ProduktivStunden).ToString("#,##0") + " Std."
            ' Five sums are added and then divided by the total hours. For example, 20000 + 1000 +
            ' 500 + 300 + 2000 = 23800 over 500 hours gives 47.60. This is a ratio of sums, not
            ' the average of the monthly bars.
            Dim dblKostenGes As Double = (lstChecked.Sum(Function(fc As BWA) fc.Gesamtkosten) _
                                          + lstChecked.Sum(Function(fc As BWA) fc.NeutralAufwand) _
                                          + lstChecked.Sum(Function(fc As BWA) fc.NeutralErtrag) _
                                          + lstChecked.Sum(Function(fc As BWA) fc.SonstigeErloese) _
                                          + lstChecked.Sum(Function(fc As BWA) fc.KalkKosten))
            ' With zero total hours the result is set to 0 instead of dividing.
            If lstChecked.Sum(Function(fc As BWA) fc.ProduktivStunden) > 0 Then
                dblKostenGes = dblKostenGes / lstChecked.Sum(Function(fc As BWA) fc.ProduktivStunden)
            Else
                dblKostenGes = 0
            End If
            ' The result is rounded to two decimals and shown with a euro sign, like the other
            ' totals.
            Me.lblAuswertungKostenProdStunden.Content = Math.Round(dblKostenGes, 2).ToString("0.00") + " €"
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

End Class
