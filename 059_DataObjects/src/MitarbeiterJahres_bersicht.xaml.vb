' Shows a per-employee timeline of daily project assignments for a chosen year and sub-period, and
' prints that timeline as a series of page images passed to an external report. The two period
' combos drive DisplayMitarbeiterJahresÜbersicht. It stores the range in the shared fields
' _ZeitraumVon and _ZeitraumBis and then calls the shared GetDataMitarbeiterJahresÜbersicht, so
' that function only sees a valid range after a display call. Any change to year, period or filter
' checkboxes clears the timeline's items, and printing refuses to run until Aktualisieren has
' rebuilt them. Printing pages through the loaded items by employee group, exports each page to
' PNG, and hands an XML file listing them to WinReportHelper.
Imports System.ComponentModel
Imports Telerik.Windows
Imports Telerik.Windows.Media.Imaging
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Imports System.Windows.Markup
Imports System.Xml.Serialization
Imports System.Xml

Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Media
Imports Telerik.Windows.Controls.TimeBar
Imports CommonPlanBZP
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Public Class MitarbeiterJahresübersicht

    ''' <summary>
    ''' Inclusive start of the shown range, set by DisplayMitarbeiterJahresÜbersicht. It is shared,
    ''' so every instance and the shared data function see the last range chosen in any instance.
    ''' </summary>
    Private Shared _ZeitraumVon As Date
    ''' <summary>
    ''' Exclusive end of the chosen range plus three days, e.g. the second quarter of year Y gives 4
    ''' July of Y. It also decides which employees count as already entered.
    ''' </summary>
    Private Shared _ZeitraumBis As Date
    ''' <summary>
    ''' Colour per standard project index. It is filled once from
    ''' AuswertungFehlzeitenJahresübersicht.DefineProjektFarbe on the first data load and then
    ''' reused by all instances.
    ''' </summary>
    Private Shared _ProjektFarben As New List(Of ProjektFarbe)
    Private _JahresübersichtItems As List(Of Item)

#Region "Public Properties"
    Public ReadOnly Property DruckListenDataContext As ReportFilesViewModel
        Get
            ' TryCast yields Nothing when the combo's DataContext is not a ReportFilesViewModel;
            ' the callers in this class use the result without a check.
            Return TryCast(Me.radcboDruckListen.DataContext, ReportFilesViewModel)
        End Get
    End Property
#End Region

#Region "Constructor"
    Public Sub New()

        ' Dieser Aufruf ist erforderlich.
        Me.InitializeComponent()

    End Sub

#End Region

#Region "Steuerelement-Events"
    Private Sub Event_MitarbeiterJahresübersicht_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            ' Controls are only filled and data only loaded when the year-overview tab is the
            ' selected one. This runs again each time Loaded fires, which resets the combos to
            ' their defaults.
            Dim oMainWindow As Main = CType(My.Application.MainWindow, Main)
            If oMainWindow.radtabPlanung.SelectedItem Is oMainWindow.radtabitmJahresübersicht Then
                ' InitControls must run first: selecting index 1 in radcboZeitraum1 fills
                ' radcboZeitraum2 through its SelectionChanged handler, and
                ' DisplayMitarbeiterJahresÜbersicht reads the selected items of both combos.
                Me.InitControls()
                Me.DisplayMitarbeiterJahresÜbersicht()

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub Event_radbtnAktualisieren_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAktualisieren.Click
        Try
            ' Reloads with the current combo and checkbox state; besides Loaded, this is the only
            ' route that refills the timeline after a selection handler has cleared it.
            Me.DisplayMitarbeiterJahresÜbersicht()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub Event_radbtnPrint_Click(sender As Object, e As RoutedEventArgs) Handles radbtnPrint.Click
        Try
            Cursor = Cursors.Wait

            Me.PrintMitarbeiterÜbersicht()

            Cursor = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub Event_radDruckFormat_Checked(sender As Object, e As RoutedEventArgs) Handles radDruckFormatA4.Checked, radDruckFormatA3.Checked
        Try

            ' Checked can fire while the XAML is being applied, before the print-list combo has
            ' its DataContext. Only after load is the radio button's Tag copied into Modul.
            If Me.IsLoaded Then
                Me.DruckListenDataContext.Modul = CType(sender, RadioButton).Tag
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub Event_radcboZeitraum_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboZeitraum1.SelectionChanged
        Try
            ' A cleared selection leaves radcboZeitraum2 as it is.
            If IsNothing(CType(sender, RadComboBox).SelectedItem) Then Exit Sub

            ' Clearing the second combo also fires its SelectionChanged, which empties the
            ' timeline through Event_radcboAuswahl_SelectionChanged.
            Me.radcboZeitraum2.Items.Clear()
            Me.radcboZeitraum2.SelectedItem = Nothing

            ' Tags 0–3 from InitControls choose year, half-year, quarter or month. The sub-items
            ' get Tags 0–18, which DisplayMitarbeiterJahresÜbersicht maps to date ranges, and the
            ' entry containing today's month is preselected.
            Select Case CType(CType(sender, RadComboBox).SelectedItem, RadComboBoxItem).Tag
                Case 0

                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "alle Monate", .Tag = 0, .IsSelected = True})
                    Me.radcboZeitraum2.SelectedIndex = 0

                Case 1

                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Januar-Juni", .Tag = 1})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Juli-Dezember", .Tag = 2})

                    ' Months 1–6 select the first half; any other month selects the second.
                    If DatePart(DateInterval.Month, Date.Today) <= 6 Then
                        Me.radcboZeitraum2.SelectedIndex = 0
                    ElseIf DatePart(DateInterval.Month, Date.Today) > 6 Then
                        Me.radcboZeitraum2.SelectedIndex = 1
                    End If
                Case 2

                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "1. Quartal", .Tag = 3})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "2. Quartal", .Tag = 4})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "3. Quartal", .Tag = 5})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "4. Quartal", .Tag = 6})

                    ' Example: in May the month falls in 4 To 6, so '2. Quartal' with Tag 4 is
                    ' selected.
                    Select Case DatePart(DateInterval.Month, Date.Today)
                        Case 1 To 3
                            Me.radcboZeitraum2.SelectedIndex = 0
                        Case 4 To 6
                            Me.radcboZeitraum2.SelectedIndex = 1
                        Case 7 To 9
                            Me.radcboZeitraum2.SelectedIndex = 2
                        Case Else
                            Me.radcboZeitraum2.SelectedIndex = 3
                    End Select
                Case 3

                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Januar", .Tag = 7})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Februar", .Tag = 8})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "März", .Tag = 9})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "April", .Tag = 10})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Mai", .Tag = 11})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Juni", .Tag = 12})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Juli", .Tag = 13})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "August", .Tag = 14})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "September", .Tag = 15})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Oktober", .Tag = 16})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "November", .Tag = 17})
                    Me.radcboZeitraum2.Items.Add(New RadComboBoxItem With {.Content = "Dezember", .Tag = 18})

                    ' The index is the month minus one, e.g. March selects index 2, 'März' with
                    ' Tag 9.
                    Select Case DatePart(DateInterval.Month, Date.Today)
                        Case 1
                            Me.radcboZeitraum2.SelectedIndex = 0
                        Case 2
                            Me.radcboZeitraum2.SelectedIndex = 1
                        Case 3
                            Me.radcboZeitraum2.SelectedIndex = 2
                        Case 4
                            Me.radcboZeitraum2.SelectedIndex = 3
                        Case 5
                            Me.radcboZeitraum2.SelectedIndex = 4
                        Case 6
                            Me.radcboZeitraum2.SelectedIndex = 5
                        Case 7
                            Me.radcboZeitraum2.SelectedIndex = 6
                        Case 8
                            Me.radcboZeitraum2.SelectedIndex = 7
                        Case 9
                            Me.radcboZeitraum2.SelectedIndex = 8
                        Case 10
                            Me.radcboZeitraum2.SelectedIndex = 9
                        Case 11
                            Me.radcboZeitraum2.SelectedIndex = 10
                        Case 12
                            Me.radcboZeitraum2.SelectedIndex = 11
                    End Select
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub
    ''' <summary>
    ''' Shares radcboZeitraum1.SelectionChanged with the handler above. Any selection change drops
    ''' the displayed items, so an overview built for the old period can't be printed under the new
    ''' selection.
    ''' </summary>
    Private Sub Event_radcboAuswahl_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboKalenderjahr.SelectionChanged, radcboZeitraum1.SelectionChanged, radcboZeitraum2.SelectionChanged
        Try
            If Not IsNothing(Me.radtliJahresübersicht.ItemsSource) Then Me.radtliJahresübersicht.ItemsSource = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub
    Private Sub Event_chkAuswahl_Changed(sender As Object, e As RoutedEventArgs) Handles chkProjekte.Checked, chkProjekte.Unchecked, chkMitarbeiterOhneZuordnung.Checked, chkMitarbeiterOhneZuordnung.Unchecked
        Try
            ' Checkbox events can fire during InitializeComponent, before the timeline field is
            ' assigned.
            If IsNothing(Me.radtliJahresübersicht) Then Exit Sub
            If Not IsNothing(Me.radtliJahresübersicht.ItemsSource) Then Me.radtliJahresübersicht.ItemsSource = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub
#End Region

#Region "Private Methods"
    Private Sub InitControls()
        Try
            With Me.radcboKalenderjahr
                .Items.Clear()
                ' Offers the previous, current and following year. The Tag holds the year as an
                ' Integer and is read back in DisplayMitarbeiterJahresÜbersicht.
                .Items.Add(New RadComboBoxItem With {.Content = (DatePart(DateInterval.Year, Date.Today) - 1).ToString, .Tag = DatePart(DateInterval.Year, Date.Today) - 1, .IsSelected = False})
                .Items.Add(New RadComboBoxItem With {.Content = DatePart(DateInterval.Year, Date.Today).ToString, .Tag = DatePart(DateInterval.Year, Date.Today), .IsSelected = True})
                .Items.Add(New RadComboBoxItem With {.Content = (DatePart(DateInterval.Year, Date.Today) + 1).ToString, .Tag = DatePart(DateInterval.Year, Date.Today) + 1, .IsSelected = False})
            End With

            With Me.radcboZeitraum1
                .Items.Clear()
                .Items.Add(New RadComboBoxItem With {.Content = "Jahr", .Tag = 0})
                .Items.Add(New RadComboBoxItem With {.Content = "6 Monate", .Tag = 1})
                .Items.Add(New RadComboBoxItem With {.Content = "Quartal", .Tag = 2})
                .Items.Add(New RadComboBoxItem With {.Content = "Monat", .Tag = 3})
                .EmptyText = "Zeitraum..."
                ' Defaults to '6 Monate'; setting the index fires SelectionChanged, which fills
                ' radcboZeitraum2 and selects the half containing today.
                .SelectedIndex = 1
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub PrintMitarbeiterÜbersicht()
        Try

            Dim strTempPath As String = WinReportHelper.TempPath
            If Not IO.Directory.Exists(strTempPath) Then IO.Directory.CreateDirectory(strTempPath)

            Dim intLimit As Integer
            ' Groups per page come from the visible height: 30 units are reserved and each group
            ' row counts 40, e.g. a height of 430 gives 10 groups. Assigning to Integer rounds the
            ' quotient.
            intLimit = (Me.radtliJahresübersicht.ActualHeight - 30) / 40
            ' A very small or collapsed view would otherwise give a page size of zero or less, and
            ' the paging loop would never advance.
            If intLimit < 1 Then intLimit = 1

            Dim oRLF As ReportFile = Me.DruckListenDataContext.SelectedReportFile
            If IsNothing(oRLF) Then
                MessageBox.Show("Bitte wählen Sie eine Druckliste aus.", "Übersicht drucken...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Nothing here means a selection change has cleared the view and it has not been
            ' refreshed since.
            Dim oItemsSource As List(Of Item) = Me.radtliJahresübersicht.ItemsSource
            If IsNothing(oItemsSource) Then
                MessageBox.Show("Bitte wählen Sie den Zeitraum aus und klicken Sie anschließend auf 'Aktualisieren'.", "Übersicht drucken...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Numbers groups in list order, and the index grows each time Gruppe changes, e.g.
            ' groups A,A,B,C,C get 1,1,2,3,3. An employee's items must be adjacent, or that
            ' employee is split across two indices.
            Dim intMaxIndex As Integer = 0
            Dim strGruppe As String = String.Empty
            For Each oItem As Item In oItemsSource
                If Not oItem.Gruppe = strGruppe Then
                    strGruppe = oItem.Gruppe
                    intMaxIndex += 1
                End If
                oItem.PrintIndex = intMaxIndex
            Next
            Dim intStart As Integer = 1
            Dim intEnd As Integer = intLimit
            Dim intSeitenZähler As Integer = 0
            Dim lstReportPng As New List(Of String)
            ' Pages hold the PrintIndex ranges 1..limit, limit+1..2*limit and so on; with 7 groups
            ' and a limit of 3 this gives pages 1–3, 4–6 and 7. Because this is Loop Until, an
            ' empty list still yields one page.
            Do
                intSeitenZähler += 1

                Me.radtliJahresübersicht.ItemsSource = Nothing

                Dim lstItemsSource As New List(Of Item)
                For Each oItem As Item In oItemsSource
                    If oItem.PrintIndex >= intStart AndAlso oItem.PrintIndex <= intEnd Then
                        lstItemsSource.Add(oItem)
                    End If
                Next
                ' The view is rebound to only this page's items, so the exported image shows just
                ' those rows.
                Me.radtliJahresübersicht.ItemsSource = lstItemsSource

                ' One file per page number in the temp folder; an older file with the same name is
                ' removed before the export.
                Dim strReportPng As String = strTempPath & "\MitarbeiterStandardProjektübersicht-Page" & intSeitenZähler.ToString & ".png"
                'Jeweils vorhandene Datei mit Bildexport löschen
                If System.IO.File.Exists(strReportPng) Then System.IO.File.Delete(strReportPng)

                ' The layout must be updated after the rebinding, or the export would capture the
                ' previous page's rows.
                Me.LayoutPrint.UpdateLayout()

                Me.LayoutPrint.ExportToImage(strReportPng, New PngBitmapEncoder())

                lstReportPng.Add(strReportPng)

                intStart = intStart + intLimit
                intEnd = intEnd + intLimit
            Loop Until intStart > intMaxIndex

            ' The title uses the visible period, with the end shown as one day before
            ' VisiblePeriodEnd.
            Dim strVon As String = Me.radtliJahresübersicht.VisiblePeriodStart.ToString("dd.MM.yy")
            Dim strBis As String = DateAdd(DateInterval.Day, -1, Me.radtliJahresübersicht.VisiblePeriodEnd).ToString("dd.MM.yy")

            Dim strXMLPath As String = strTempPath & "\MitarbeiterStandardprojektÜbersicht.xml"
            Dim strTitel As String = "Mitarbeiter-Standardprojektübersicht (Zeitraum: " & strVon & " - " & strBis & ")"
            ' The XML lists the PNG paths in page order together with the title for the report.
            Call XML.WriteXMLFile_MitarbeiterStandardprojektÜbersicht(strXMLPath, lstReportPng, strTitel)

            ' Restores the full list after the last page, so the screen shows every group again.
            Me.radtliJahresübersicht.ItemsSource = oItemsSource

            ' Command string for the external report. It carries the module and file from the
            ' chosen print list, the firm number and the XML path; every value except FirmenNr is
            ' quoted.
            Dim strParameter As String = "Modul=""" & oRLF.ReportModul & """ FirmenNr=" & AppSettings.FirmenNr.ToString & " Modus=""P"" WinState=""M"" XML=""" & strXMLPath & """ ReportFile=""" & oRLF.ReportFilePath & """"
            WinReportHelper.StartWinReport(strParameter, False)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub DisplayMitarbeiterJahresÜbersicht()
        Try
            Cursor = Cursors.Wait

            ' The year is the selected year item's Tag, set in InitControls.
            Dim intYear As Integer = CType(Me.radcboKalenderjahr.SelectedItem, RadComboBoxItem).Tag

            _ZeitraumVon = New Date(intYear, 1, 1, 0, 0, 0)
            _ZeitraumBis = New Date(intYear + 1, 1, 1, 0, 0, 0)

            With Me.radtliJahresübersicht

                ' Maps radcboZeitraum2 Tags to half-open ranges: 1–2 are halves, 3–6 quarters and
                ' 7–18 months (Tag minus 6 is the month). Tag 0 and unknown tags give the whole
                ' year. E.g. Tag 9 gives 1 March to 1 April.
                Select Case CType(Me.radcboZeitraum2.SelectedItem, RadComboBoxItem).Tag
                    Case 0
                        _ZeitraumVon = New Date(intYear, 1, 1)
                        _ZeitraumBis = New Date(intYear + 1, 1, 1)

                    Case 1
                        _ZeitraumVon = New Date(intYear, 1, 1)
                        _ZeitraumBis = New Date(intYear, 7, 1)

                    Case 2
                        _ZeitraumVon = New Date(intYear, 7, 1)
                        _ZeitraumBis = New Date(intYear + 1, 1, 1)

                    Case 3
                        _ZeitraumVon = New Date(intYear, 1, 1)
                        _ZeitraumBis = New Date(intYear, 4, 1)

                    Case 4
                        _ZeitraumVon = New Date(intYear, 4, 1)
                        _ZeitraumBis = New Date(intYear, 7, 1)

                    Case 5
                        _ZeitraumVon = New Date(intYear, 7, 1)
                        _ZeitraumBis = New Date(intYear, 10, 1)

                    Case 6
                        _ZeitraumVon = New Date(intYear, 10, 1)
                        _ZeitraumBis = New Date(intYear + 1, 1, 1)

                    Case 7
                        _ZeitraumVon = New Date(intYear, 1, 1)
                        _ZeitraumBis = New Date(intYear, 2, 1)

                    Case 8
                        _ZeitraumVon = New Date(intYear, 2, 1)
                        _ZeitraumBis = New Date(intYear, 3, 1)

                    Case 9
                        _ZeitraumVon = New Date(intYear, 3, 1)
                        _ZeitraumBis = New Date(intYear, 4, 1)

                    Case 10
                        _ZeitraumVon = New Date(intYear, 4, 1)
                        _ZeitraumBis = New Date(intYear, 5, 1)

                    Case 11
                        _ZeitraumVon = New Date(intYear, 5, 1)
                        _ZeitraumBis = New Date(intYear, 6, 1)

                    Case 12
                        _ZeitraumVon = New Date(intYear, 6, 1)
                        _ZeitraumBis = New Date(intYear, 7, 1)

                    Case 13
                        _ZeitraumVon = New Date(intYear, 7, 1)
                        _ZeitraumBis = New Date(intYear, 8, 1)

                    Case 14
                        _ZeitraumVon = New Date(intYear, 8, 1)
                        _ZeitraumBis = New Date(intYear, 9, 1)

                    Case 15
                        _ZeitraumVon = New Date(intYear, 9, 1)
                        _ZeitraumBis = New Date(intYear, 10, 1)

                    Case 16
                        _ZeitraumVon = New Date(intYear, 10, 1)
                        _ZeitraumBis = New Date(intYear, 11, 1)

                    Case 17
                        _ZeitraumVon = New Date(intYear, 11, 1)
                        _ZeitraumBis = New Date(intYear, 12, 1)

                    Case 18
                        _ZeitraumVon = New Date(intYear, 12, 1)
                        _ZeitraumBis = New Date(intYear + 1, 1, 1)

                    Case Else
                        _ZeitraumVon = New Date(intYear, 1, 1)
                        _ZeitraumBis = New Date(intYear + 1, 1, 1)

                End Select

                ' Pads the end by three days, so the period, the visible range and the data query
                ' all run past the chosen end. E.g. December (Tag 18) ends on 4 January of the
                ' following year.
                _ZeitraumBis = DateAdd(DateInterval.Day, 3, _ZeitraumBis)
                .PeriodStart = _ZeitraumVon
                .PeriodEnd = _ZeitraumBis
                .VisiblePeriodStart = _ZeitraumVon
                .VisiblePeriodEnd = _ZeitraumBis

                ' The range fields must be set before this call, because the shared function reads
                ' them instead of taking them as parameters.
                Me._JahresübersichtItems = GetDataMitarbeiterJahresÜbersicht(Me.chkProjekte.IsChecked, Me.chkMitarbeiterOhneZuordnung.IsChecked)
                .ItemsSource = Me._JahresübersichtItems

                ' Built after PeriodStart and PeriodEnd are set, because it reads them.
                .AnnotationsSource = Me.CreateAnnotationsSource

                Cursor = Nothing
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub
    ''' <summary>
    ''' Builds background markers over the whole period. A day listed in AppSettings.Feiertage gets
    ''' a one-day item, and a Saturday gets a two-day item that also covers Sunday.
    ''' </summary>
    Private Function CreateAnnotationsSource() As List(Of Item)
        Try
            Dim lstAnnotationsSource As New List(Of Item)

            Dim dtmPeriodStart As Date = Me.radtliJahresübersicht.PeriodStart
            Dim dtmPeriodEnd As Date = Me.radtliJahresübersicht.PeriodEnd

            ' Drops any time of day from PeriodStart, so each step lands on midnight and can match
            ' a holiday's Datum exactly.
            Dim dtmTag As Date = New Date(DatePart(DateInterval.Year, dtmPeriodStart), DatePart(DateInterval.Month, dtmPeriodStart), DatePart(DateInterval.Day, dtmPeriodStart), 0, 0, 0)

            ' PeriodEnd is included, so the padding days after the chosen period are marked too.
            Do While dtmTag <= dtmPeriodEnd

                Dim oFeiertag As CommonPlanBZP.DataObjects.DataObjectFeiertag = Nothing
                If Not IsNothing(AppSettings.Feiertage) Then
                    oFeiertag = AppSettings.Feiertage.Find(Function(fc) fc.Datum = dtmTag)
                End If
                ' Holidays are tested first. A holiday on a Saturday gets one day, and the
                ' following Sunday is then checked as a plain day and is only marked if it is
                ' itself a holiday.
                If Not IsNothing(oFeiertag) Then
                    lstAnnotationsSource.Add(New Item With {.DatumVon = dtmTag, .Dauer = TimeSpan.FromDays(1), .ZIndex = 100})
                    dtmTag = DateAdd(DateInterval.Day, 1, dtmTag)

                ElseIf Weekday(dtmTag) = 7 Then
                    ' Weekday returns 7 for Saturday with the default Sunday-first week. Stepping
                    ' two days skips Sunday, which the two-day item already covers.
                    lstAnnotationsSource.Add(New Item With {.DatumVon = dtmTag, .Dauer = TimeSpan.FromDays(2), .ZIndex = 100})
                    dtmTag = DateAdd(DateInterval.Day, 2, dtmTag)

                Else
                    dtmTag = DateAdd(DateInterval.Day, 1, dtmTag)

                End If
            Loop

            Return lstAnnotationsSource

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Function

#End Region

#Region "Shared Functions"
    ''' <summary>
    ''' Builds timeline items for _ZeitraumVon to _ZeitraumBis: one item per employee and day,
    ''' labelled and coloured by standard project index. When pbolAlleMitarbeiter is set, an empty
    ''' item follows for each employee present in the period but without entries. Shows a message
    ''' and returns an empty list if the query finds nothing or anything throws.
    ''' </summary>
    Public Shared Function GetDataMitarbeiterJahresÜbersicht(pbolProjekte As Boolean, pbolAlleMitarbeiter As Boolean) As List(Of Item)
        Try
            Dim lstItemsSource As New List(Of Item)

            ' The colour table is loaded lazily on first use and kept for later calls.
            If _ProjektFarben.Count = 0 Then _ProjektFarben = AuswertungFehlzeitenJahresübersicht.DefineProjektFarbe()

            'Holt alle Daten aus der Datenbank
            Dim dstJahresübersicht As DataSet = PlanData.ProjektData.GetDataMitarbeiterJahresÜbersicht(_ZeitraumVon, _ZeitraumBis, pbolProjekte)
            ' Only the first table of the result is used.
            If dstJahresübersicht.Tables(0).Rows.Count = 0 Then
                MessageBox.Show("Für den definierten Zeitraum liegen keine Daten vor!", "Mitarbeiterübersicht...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return lstItemsSource
            End If

            'Zunächst alle gefundenen Einträge zu neuen Items (für jeden Tag eines) erstellen
            For Each dr As DataRow In dstJahresübersicht.Tables(0).Rows

                ' Items are grouped by Name1, so rows of two employees with the same Name1 land in
                ' one group and merge on shared dates.
                Dim lstrName As String = CType(dr.Item("Name1"), String)
                Dim lstrDatum As Date = dr.Item("Datum")

                Dim lstrToolTip As String = String.Empty
                Dim lstrStdProjektDisplay As String = String.Empty
                Dim lstrBeschriftung As String = String.Empty
                Dim lbrushHintergrund As Windows.Media.Brush = New SolidColorBrush(Colors.Transparent)
                Dim lintStdPrjIndex As Integer = 0

                Dim oItem As Item = lstItemsSource.Find(Function(fc As Item) fc.Gruppe = lstrName And fc.DatumVon = lstrDatum)
                ' A second row for the same name and date extends the first item's tooltip and
                ' adds no item of its own.
                If Not IsNothing(oItem) Then
                    'Falls es den Task schon gibt, fügt sich eine neue Zuordnung einfach an den vorhandenen Eintrag an
                    oItem.ToolTipText += vbCrLf & "Projekt: " & dr.Item("PrjNr").ToString
                    Continue For
                End If

                ' A missing StdPrjIndex counts as 0, an ordinary project.
                If Not IsDBNull(dr.Item("StdPrjIndex")) Then lintStdPrjIndex = dr.Item("StdPrjIndex")

                ' Index 0 shows 'P' with the date and project number on a transparent background.
                ' Any other index takes its tooltip text from AppSettings.GetStdProjektBezeichnung
                ' and its colour from _ProjektFarben, and stays transparent when no colour is
                ' defined.
                Select Case lintStdPrjIndex
                    Case 0
                        lstrBeschriftung = "P"
                        lstrToolTip = "Datum: " & lstrDatum.ToString("dd.MM.yy") & vbCrLf & "Projekt: " & dr.Item("PrjNr").ToString
                    Case Else
                        ' The label shown is whatever lstrBeschriftung holds after this call.
                        lstrStdProjektDisplay = AppSettings.GetStdProjektBezeichnung(lintStdPrjIndex, lstrBeschriftung, "")
                        lstrToolTip = lstrDatum.ToString("dd.MM.yy") & vbCrLf & lstrStdProjektDisplay

                        Dim oProjektFarbe As ProjektFarbe = _ProjektFarben.Find(Function(fc) fc.StdPrjIndex = lintStdPrjIndex)
                        If Not IsNothing(oProjektFarbe) Then lbrushHintergrund = oProjektFarbe.PrjColor
                End Select

                ' A Dauer of 1439 minutes ends the item at 23:59 of its day, one minute short of
                ' midnight, so consecutive days never share an instant.
                Dim oNewItem As New Item With {.Gruppe = lstrName,
                                               .Beschriftung = lstrBeschriftung,
                                               .DatumVon = lstrDatum,
                                               .Dauer = TimeSpan.FromMinutes(1439),
                                               .Hintergrund = lbrushHintergrund,
                                               .Rahmen = New SolidColorBrush(Colors.DarkGray),
                                               .ToolTipText = lstrToolTip}
                lstItemsSource.Add(oNewItem)
            Next

            'Dann alle Mitarbeiter, zu denen keine Tätigkeit im Zeitraum gefunden wurde, hinzufügen.
            If pbolAlleMitarbeiter = True Then
                ' Employees who already have items are skipped, matched by name.
                For Each lobjMitarbeiter As DataObjects.DataObjectMitarbeiter In AppSettings.Mitarbeiter

                    Dim lblnMitarbeiterExists As Boolean = Not IsNothing(lstItemsSource.Find(Function(fc As Item) fc.Gruppe = lobjMitarbeiter.Name1))
                    ' If with two operands returns False when the comparison is Nothing, so an
                    ' employee without an entry date counts as entered; one who enters after
                    ' _ZeitraumBis does not.
                    Dim lblnIsEingetreten As Boolean = Not If(lobjMitarbeiter.DatumEintritt > _ZeitraumBis, False)
                    Dim lblnIsAusgetreten As Boolean = False
                    ' An exit date before _ZeitraumVon excludes the employee; an employee without
                    ' an exit date is kept.
                    If Not IsNothing(lobjMitarbeiter.DatumAustritt) Then lblnIsAusgetreten = CBool(lobjMitarbeiter.DatumAustritt < _ZeitraumVon)

                    If lblnMitarbeiterExists = False AndAlso lblnIsEingetreten = True AndAlso lblnIsAusgetreten = False Then

                        ' Only Gruppe is set, so the employee appears as an empty row; when
                        ' printing, that row still takes its own PrintIndex.
                        Dim oItem As New Item With {.Gruppe = lobjMitarbeiter.Name1}

                        lstItemsSource.Add(oItem)
                    End If
                Next
            End If

            Return lstItemsSource

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            ' On failure, callers still receive a list and never Nothing.
            Return New List(Of Item)

        End Try
    End Function

#End Region

End Class
