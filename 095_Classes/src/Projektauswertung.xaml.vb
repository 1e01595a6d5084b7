' Drives a project evaluation view with two modes, chosen by Modus. In one mode the grid lists
' single projects; in the other, rows are merged by project kind and two bar charts are drawn. A
' date range picked in whole months feeds GetData, which loads invoices and projects, filters them
' and stores the rows in the shared AppSettings.Projektauswertung list. SetItemSource then binds
' that list to the grid and, in the kind mode, groups it first. Any change of date, site manager
' or project kind clears the grid through ClearContent, so the OK button must be pressed again.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ChartView
Imports Telerik.Charting
Imports Telerik.Windows.Data
Imports Common.VB.Dialogs


Partial Public Class Projektauswertung

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Instances share this event; RefreshData answers only the calls whose mode number matches
        ' its own Modus.
        AddHandler Main.SetProjektauswertungData, AddressOf RefreshData
    End Sub

#Region "Vars & Properties"
    ''' <summary>
    ''' Compared against the AppSettings.ProjektAuswertungModus values in SetModus, SetItemSource
    ''' and RefreshData; any other value leaves the chart row, columns and grid as they are.
    ''' </summary>
    Public Property Modus As Integer

#End Region


#Region "Event"
    ''' <summary>
    ''' The three detail columns always toggle together, so after each click they are either all
    ''' shown or all hidden.
    ''' </summary>
    Private Sub Event_radbtnDetail_Click(sender As Object, e As RoutedEventArgs)
        Try
            If (TypeOf (sender) Is Telerik.Windows.Controls.RadButton) Then
                Me.radgrdcolNachKaErbrachtLohn.IsVisible = Not Me.radgrdcolNachKaErbrachtLohn.IsVisible
                Me.radgrdcolNachKaErbrachtMaterial.IsVisible = Not Me.radgrdcolNachKaErbrachtMaterial.IsVisible
                Me.radgrdcolNachKaErbrachtFremdleistung.IsVisible = Not Me.radgrdcolNachKaErbrachtFremdleistung.IsVisible
                ' The summary column is the reverse of the details: shown while the details are
                ' hidden, hidden while they are shown.
                Me.radgrdcolNachKaErbracht.IsVisible = Not (Me.radgrdcolNachKaErbrachtLohn.IsVisible And
                                                         Me.radgrdcolNachKaErbrachtMaterial.IsVisible And
                                                         Me.radgrdcolNachKaErbrachtFremdleistung.IsVisible)
                ' The label text means "hide" while the details are visible and "show" while they
                ' are hidden.
                Me.lblDetailsNachKaErbracht.Content = If((Me.radgrdcolNachKaErbrachtLohn.IsVisible And
                                                         Me.radgrdcolNachKaErbrachtMaterial.IsVisible And
                                                         Me.radgrdcolNachKaErbrachtFremdleistung.IsVisible), "ausblenden", "anzeigen")
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnExport_Click(sender As Object, e As RoutedEventArgs)
        Try
            If (TypeOf (sender) Is Telerik.Windows.Controls.RadButton) Then
                ' Checks for null before the cast, because the grid is unbound after ClearContent
                ' and before the first load; the cast covers both the project rows and the grouped
                ' kind rows.
                If IsNothing(Me.radgrdProjektauswertung.ItemsSource) OrElse CType(Me.radgrdProjektauswertung.ItemsSource, List(Of DataClasses.Projektauswertung)).Count = 0 Then
                    CdMsgBox.ShowMsg("Es liegen keine Daten für den (Excel-)Datenexport vor." & vbCrLf & "Bitte rufen Sie zunächst die gewünschten Daten ab und versuchen es anschließend erneut.", "keine Daten für den Export...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                ElseIf Classes.ExportDataGrid.Export(Me.radgrdProjektauswertung, False, True, False, True) Then
                    CdMsgBox.ShowMsg("Der Export wurde erfolgreich abgeschlossen.", "Export-Info...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Loads into the shared list first, then binds it; in the kind mode SetItemSource also groups
    ''' the rows and builds the charts.
    ''' </summary>
    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.GetData()
            Me.SetItemSource(False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_raddrpInfo_DropDownOpening(sender As Object, e As RoutedEventArgs)
        Try
            Me.txbInfo.Text = "es werden Projekte berücksichtigt für die innerhalb des definierten Zeitraums die (Schluß-)Rechnung gedruckt wurde."
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Both pickers share this handler and snap the pick to whole months: start goes to day 1 and
    ''' end to the month's last day.
    ''' </summary>
    Private Sub Event_raddtpStartEnde_DropDownClosed(sender As Object, e As RoutedEventArgs) Handles raddtpStart.DropDownClosed, raddtpEnde.DropDownClosed
        Try
            Dim lvarDate As Date? = DirectCast(sender, RadDateTimePicker).SelectedDate
            If Not IsNothing(lvarDate) Then
                If sender Is Me.raddtpStart Then
                    ' Setting SelectedValue to day 1 keeps the label and the stored start on a
                    ' month boundary, whatever day was clicked.
                    Me.raddtpStart.SelectedValue = New Date(DatePart(DateInterval.Year, lvarDate.Value), DatePart(DateInterval.Month, lvarDate.Value), 1)
                    ' The label shows month and year as "MM-yyyy", so month 3 gives "03-" followed
                    ' by the year.
                    Me.lblStart.Content = DatePart(DateInterval.Month, lvarDate.Value).ToString("00") & "-" & DatePart(DateInterval.Year, lvarDate.Value).ToString
                ElseIf sender Is Me.raddtpEnde Then
                    Dim lvardtDatum = lvarDate.Value
                    ' Steps one day at a time until the month changes, then steps back one day.
                    ' For a pick on day 14 of a 30-day month, that is 17 steps to day 1 of the
                    ' next month, then back to day 30.
                    While DatePart(DateInterval.Month, lvardtDatum) = DatePart(DateInterval.Month, lvarDate.Value)
                        lvardtDatum = DateAdd(DateInterval.Day, 1, lvardtDatum)
                    End While
                    Me.raddtpEnde.SelectedValue = DateAdd(DateInterval.Day, -1, lvardtDatum)
                    Me.lblEnde.Content = DatePart(DateInterval.Month, lvarDate.Value).ToString("00") & "-" & DatePart(DateInterval.Year, lvarDate.Value).ToString
                End If
                ' Any new date clears the grid and checks the range again, so old results never
                ' stay on screen under a new period.
                Me.ClearContent()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The site manager and project kind boxes share this handler; index 0 means no filter in
    ''' GetData.
    ''' </summary>
    Private Sub Event_radcboBauleiterProjektart_DropDownClosed(sender As Object, e As EventArgs) Handles radcboBauleiter.DropDownClosed, radcboProjektart.DropDownClosed
        Try
            If AppSettings.DemoModus Then
                MessageBox.Show("diese Funktion ist im Demo-Modus nicht gültig.", "Auswahl Bauleiter bzw. Projektart ", MessageBoxButton.OK, MessageBoxImage.Information)
                ' In demo mode the choice is reset to index 0, which GetData reads as no filter.
                CType(sender, Telerik.Windows.Controls.RadComboBox).SelectedIndex = 0
                Exit Sub
            End If
            Me.ClearContent()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_lblStartEnde_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lblStart.MouseLeftButtonDown, lblEnde.MouseLeftButtonDown
        Try
            ' Clicking a month label opens the matching picker's drop-down, so the label works as
            ' the picker's visible face.
            If (sender Is Me.lblStart) Then
                Me.raddtpStart.IsDropDownOpen = True
            ElseIf (sender Is Me.lblEnde) Then
                Me.raddtpEnde.IsDropDownOpen = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnInfoErbrachNachkalkulation_Click(sender As Object, e As RoutedEventArgs)
        Try
            If (TypeOf (sender) Is Telerik.Windows.Controls.RadButton) Then
                ' The button's Tag carries the row's project number; in the kind mode this is the
                ' number of the first project merged into that row.
                Dim lvarPrjNr = CType(sender, Telerik.Windows.Controls.RadButton).Tag.ToString
                Dim lvarDtaProjektauswertung = CType(Me.radgrdProjektauswertung.ItemsSource, List(Of DataClasses.Projektauswertung)).Find(Function(fc) fc.PrjNr = lvarPrjNr)
                If Not IsNothing(lvarDtaProjektauswertung) Then
                    ' In the kind mode this text holds the info of every merged project, joined by
                    ' FilterProjektarten.
                    CdMsgBox.ShowMsg(lvarDtaProjektauswertung.InfoLohnMaterialFremd, "", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' InitControls runs on every Loaded event; its handler wiring is written to survive being
    ''' repeated.
    ''' </summary>
    Private Sub Event_Projektauswertung_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Me.InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_Projektauswertung_UnLoaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded

    End Sub

    Private Sub Event_radbtnInfoStdUeberschuss_ToolTipOpening(sender As Object, e As System.Windows.Controls.ToolTipEventArgs)
        If (TypeOf (sender) Is Telerik.Windows.Controls.RadButton) Then
            CType(sender, Telerik.Windows.Controls.RadButton).ToolTip = "A: 1000" & vbCrLf & "B: 2000"
        End If
    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' The OK button is disabled first and enabled again only when both dates are set and the end
    ''' is not before the start. If either date is empty, the grid is not cleared here.
    ''' </summary>
    Private Sub ClearContent()
        Try
            Me.radbtnOK.IsEnabled = False
            If Not IsNothing(Me.raddtpStart.SelectedValue) AndAlso Not IsNothing(Me.raddtpEnde.SelectedValue) Then
                ' Unbinds the grid and hides the charts so no results from another range stay
                ' visible.
                Me.SetItemSource(True)
                If (Me.raddtpEnde.SelectedDate >= Me.raddtpStart.SelectedDate) Then
                    Me.radbtnOK.IsEnabled = True
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' With pbolNoBinding True the grid is only cleared. Otherwise the shared list is bound, as it
    ''' stands in the project mode or after grouping in the kind mode. The combo boxes are refilled
    ''' on every call.
    ''' </summary>
    Public Sub SetItemSource(Optional pbolNoBinding As Boolean = False)
        Try
            Me.radcboBauleiter.ItemsSource = Classes.AppSettings.BauleiterVelvelor
            Me.radcboProjektart.ItemsSource = Classes.AppSettings.ProjektartVelvelor

            If pbolNoBinding Then
                Me.radgrdProjektauswertung.ItemsSource = Nothing
                Me.grdChart.Visibility = Visibility.Collapsed
            ElseIf Me.Modus = Classes.AppSettings.ProjektAuswertungModus.ProjektAuswertung Then
                Me.radgrdProjektauswertung.ItemsSource = Classes.AppSettings.Projektauswertung
            ElseIf Me.Modus = Classes.AppSettings.ProjektAuswertungModus.ProjektArtenAuswertung Then
                ' Grouping must come before the two chart loaders, because they read the shared
                ' list and draw one bar per row.
                Classes.AppSettings.Projektauswertung = Me.FilterProjektarten
                Me.radgrdProjektauswertung.ItemsSource = Classes.AppSettings.Projektauswertung
                Call Me.LoadChartProjektartenauswertungGewinnVerlust()
                Call Me.LoadChartProjektartenauswertungLohnwerte()
                Me.grdChart.Visibility = Visibility.Visible
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Merges the shared rows into one row per project kind. The key is the trimmed, upper-cased
    ''' kind, and an empty kind becomes "KEINE", so "Flachdach " and "flachdach" fall into the same
    ''' group. The first row of a kind becomes the group row; later rows add their hours, wage
    ''' values, costs and billed amounts to it.
    ''' </summary>
    Private Function FilterProjektarten() As List(Of DataClasses.Projektauswertung)
        Dim lvarneueProjektauswertung = New List(Of DataClasses.Projektauswertung)
        Try
            For Each r In Classes.AppSettings.Projektauswertung
                Dim lvarProjektart = r.Projektart.Trim.ToUpper
                If lvarProjektart = String.Empty Then
                    lvarProjektart = "KEINE"
                End If
                Dim lvarProjektauswertung = lvarneueProjektauswertung.Find(Function(fc) fc.Projektart = lvarProjektart)
                If IsNothing(lvarProjektauswertung) Then
                    ' Each project's info text gets a "Projekt: <number>" header and a blank line
                    ' after it, so the joined text of a group can be read project by project.
                    r.InfoLohnMaterialFremd = "Projekt: " & r.PrjNr & vbCrLf & r.InfoLohnMaterialFremd & vbCrLf & vbCrLf
                    lvarneueProjektauswertung.Add(r)
                    ' The added row takes the normalised key, so the Find above matches it for
                    ' later rows of the same kind.
                    lvarneueProjektauswertung(lvarneueProjektauswertung.Count - 1).Projektart = lvarProjektart
                Else
                    lvarProjektauswertung.StundenPlan += r.StundenPlan
                    lvarProjektauswertung.StundenIst += r.StundenIst
                    lvarProjektauswertung.Lohnwerte += r.Lohnwerte
                    lvarProjektauswertung.KostenKalk += r.KostenKalk
                    lvarProjektauswertung.NachKaErbracht += r.NachKaErbracht
                    lvarProjektauswertung.Berechnet += r.Berechnet
                    lvarProjektauswertung.InfoLohnMaterialFremd += "Projekt: " & r.PrjNr & vbCrLf & r.InfoLohnMaterialFremd & vbCrLf & vbCrLf
                End If
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

        ' If an exception is shown, the groups built so far are still returned.
        Return lvarneueProjektauswertung
    End Function

    ''' <summary>
    ''' The project mode hides the chart row and shows the number, search term and site manager
    ''' columns. The kind mode hides those columns, since a merged row has no single project. It
    ''' gives the chart row half of the two rows' current combined height; for example a 600 px grid
    ''' and a 0 px chart row give a 300 px chart row.
    ''' </summary>
    Private Sub SetModus()
        Try
            Select Case True
                Case (Me.Modus = Classes.AppSettings.ProjektAuswertungModus.ProjektAuswertung)
                    Me.grdrowChart.Height = New GridLength(0, GridUnitType.Pixel)
                    Me.ragdrdcolPrjNr.IsVisible = True
                    Me.ragdrdcolSuchbegriff.IsVisible = True
                    Me.ragdrdcolBauleiter.IsVisible = True
                Case (Me.Modus = Classes.AppSettings.ProjektAuswertungModus.ProjektArtenAuswertung)
                    Me.grdrowChart.Height = New GridLength((Me.grdrowDataGrid.ActualHeight + Me.grdrowChart.ActualHeight) / 2, GridUnitType.Pixel)
                    Me.ragdrdcolPrjNr.IsVisible = False
                    Me.ragdrdcolSuchbegriff.IsVisible = False
                    Me.ragdrdcolBauleiter.IsVisible = False
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub RefreshData(sender As Object, pintModus As Integer)
        Try
            If pintModus = Me.Modus Then
                ' Without a full range, a default of three whole months ending last month is set
                ' before loading.
                If IsNothing(Me.raddtpStart.SelectedValue) Or IsNothing(Me.raddtpEnde.SelectedValue) Then
                    'Zeitraum: letzen 3 Monate
                    Me.raddtpEnde.SelectedValue = Common.VB.Classes.DateTimeFunctions.GetDatumLetzterTagMonat(DateAdd(DateInterval.Month, -1, Date.Today))
                    Me.lblEnde.Content = DatePart(DateInterval.Month, Me.raddtpEnde.SelectedValue.Value).ToString("00") & "-" & DatePart(DateInterval.Year, Me.raddtpEnde.SelectedValue.Value).ToString
                    ' The start is day 1 of the month three months before today. With today in
                    ' month 6, the start is day 1 of month 3 and the end date is built from month
                    ' 5.
                    Dim lvardatStart = DateAdd(DateInterval.Month, -3, Date.Today)
                    Me.raddtpStart.SelectedValue = New Date(DatePart(DateInterval.Year, lvardatStart), DatePart(DateInterval.Month, lvardatStart), 1)
                    Me.lblStart.Content = DatePart(DateInterval.Month, Me.raddtpStart.SelectedValue.Value).ToString("00") & "-" & DatePart(DateInterval.Year, Me.raddtpStart.SelectedValue.Value).ToString
                End If
                Call Me.GetData()
                Call Me.SetItemSource(False)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub GetData()
        Try
            ' The shared list is emptied first, so every early Exit Sub below leaves an empty list
            ' rather than results from an earlier range.
            AppSettings.Projektauswertung = New List(Of DataClasses.Projektauswertung)
            AppSettings.ProjektauswertungStart = Me.raddtpStart.SelectedValue.Value
            AppSettings.ProjektauswertungEnde = Me.raddtpEnde.SelectedValue.Value
            If AppSettings.DemoModus Then
                Me.GetDataDemo()
                Exit Sub
            End If
            '1. Rechnungen laden
            Dim lvarErrMsg = String.Empty
            Dim lvarRepoFilterValues As New Dictionary(Of String, Object)
            lvarRepoFilterValues.Clear()
            Dim Repo = New DataClasses.RechausRechnungenRepository(Application.DataAccess)
            ' Errors are reported through lvarErrMsg rather than an exception; a non-empty message
            ' stops the load.
            Dim lvarRechnungen = Repo.GetByDatum(AppSettings.ProjektauswertungStart, AppSettings.ProjektauswertungEnde, lvarErrMsg, False)
            If Not String.IsNullOrEmpty(lvarErrMsg) Then
                MessageBox.Show("Fehler beim Laden der Rechnungen." & vbNewLine & lvarErrMsg, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
            AppSettings.Rechnungen = New List(Of DataClasses.RechausRechnungen)
            For Each r In lvarRechnungen
                ' Only invoices whose kind is "Rechnung" or "Schluß-Rechnung" decide which
                ' projects count.
                If r.Rechnungsart = "Rechnung" Or r.Rechnungsart = "Schluß-Rechnung" Then
                    AppSettings.Rechnungen.Add(r)
                End If
            Next
            If AppSettings.Rechnungen.Count = 0 Then
                MessageBox.Show("im Zeitraum: " & AppSettings.ProjektauswertungStart.ToString("dd.MM.yy") & " - " & AppSettings.ProjektauswertungEnde.ToString("dd.MM.yy") & " wurden keine Projekte abgeschlossen.", "Prüfe Projekte im Rechnungsausgangsbuch...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            '2. Market-Für-Manager-Projekte laden
            lvarErrMsg = String.Empty
            lvarRepoFilterValues.Clear()
            Dim ReproPrjRep = New DataClasses.PrjVormaskeRepository(Application.DataAccess)
            Dim lvarProjektstatus As New List(Of String)
            lvarProjektstatus.Add("%Rechnung gedruckt%")
            lvarProjektstatus.Add("%Schlußechnung gedruckt%")
            ' Projects are asked for by status patterns with % wildcards, and only for the project
            ' numbers of the invoices kept above.
            Dim lvarProjektauswertung = ReproPrjRep.GetListByStatus(lvarProjektstatus, lvarErrMsg, AppSettings.Rechnungen.Select(Function(r) (r.RepPrjNr)).ToList)
            If Not String.IsNullOrEmpty(lvarErrMsg) Then
                MessageBox.Show("Fehler beim Laden der Projekt-Daten." & vbNewLine & lvarErrMsg, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                ' On a load error the view continues with an empty project list, which ends in the
                ' "no projects" message further down.
                AppSettings.ProjekteAktuell = New List(Of DataClasses.PrjVormaske)
            Else
                AppSettings.ProjekteAktuell = lvarProjektauswertung
            End If
            'Teilrechnung herrausfiltern, basierenden Schlußrechnungsdaten abhandeln....
            AppSettings.ProjekteAktuell.RemoveAll(Function(fc) fc.Status.Contains("Teilrechnung"))
            For Each lvarProj In AppSettings.ProjekteAktuell
                Dim lvarStatus = lvarProj.Status
                If Not String.IsNullOrEmpty(lvarStatus) Then
                    ' Only the part of the status before the first "|" is kept; "Rechnung
                    ' gedruckt|x" becomes "Rechnung gedruckt".
                    If lvarStatus.IndexOf("|") >= 0 Then
                        lvarStatus = lvarStatus.Substring(0, lvarStatus.IndexOf("|"))
                    End If
                End If
                AppSettings.Projektauswertung.Add(New DataClasses.Projektauswertung With {.PrjNr = lvarProj.PrjRepNr, .Suchbegriff = lvarProj.Suchbegriff, .Status = lvarStatus, .Bauleiter = lvarProj.Sachbearbeiter, .Projektart = lvarProj.Projektart})
            Next

            If AppSettings.Projektauswertung.Count > 0 Then
                ' Index 0 of the site manager box means all; any other entry keeps only rows whose
                ' Bauleiter equals its text exactly.
                If Me.radcboBauleiter.SelectedIndex > 0 Then
                    Dim lvarBauleiter As String = Me.radcboBauleiter.SelectedItem.ToString()
                    AppSettings.Projektauswertung = AppSettings.Projektauswertung.FindAll(Function(fc) fc.Bauleiter = lvarBauleiter)
                End If
            End If

            If AppSettings.Projektauswertung.Count > 0 Then
                ' The same rule applies to project kind. This exact match runs before
                ' FilterProjektarten upper-cases the kinds.
                If Me.radcboProjektart.SelectedIndex > 0 Then
                    Dim lvarProjektart As String = Me.radcboProjektart.SelectedItem.ToString()
                    AppSettings.Projektauswertung = AppSettings.Projektauswertung.FindAll(Function(fc) fc.Projektart = lvarProjektart)
                End If
            End If

            If AppSettings.Projektauswertung.Count = 0 Then
                MessageBox.Show("für die ausgewählten Krtiterien liegt keine Projekte vor.", "ermittle Ergberniss für die Projektauswertung...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' The filtered rows go to ProjektAuswerter.ProjekteAuswerten, which works on the same
            ' list the grid binds to.
            Classes.ProjektAuswerter.ProjekteAuswerten(AppSettings.Projektauswertung, False)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the shared list with 15 rows in place of loaded data: rows 1 to 5 are Flachdach, 6 to
    ''' 10 Steildach and 11 to 15 Fassade. Figures come from DummyData.GetRandom with the given
    ''' bounds.
    ''' </summary>
    Public Sub GetDataDemo()
        Try
            AppSettings.Projektauswertung = New List(Of DataClasses.Projektauswertung)
            AppSettings.ProjektauswertungStart = Me.raddtpStart.SelectedValue.Value
            AppSettings.ProjektauswertungEnde = Me.raddtpEnde.SelectedValue.Value
            For i = 1 To 15
                Dim lvarprojektart = String.Empty
                Select Case i
                    Case 1 To 5
                        lvarprojektart = "Flachdach"
                    Case 6 To 10
                        lvarprojektart = "Steildach"
                    Case Else
                        lvarprojektart = "Fassade"
                End Select

                ' The project number is "1804" followed by the three-digit index, so row 7 gets
                ' "1804007" and the search term "Steildach (1804007)".
                AppSettings.Projektauswertung.Add(New DataClasses.Projektauswertung With {.StundenIst = DummyData.GetRandom(200, 300), .StundenPlan = DummyData.GetRandom(200, 300),
                                                                                         .PrjNr = "1804" & i.ToString("000"), .Suchbegriff = lvarprojektart & " (" & "1804" & i.ToString("000") & ")",
                                                                                         .Lohnwerte = DummyData.GetRandom(200, 300), .KostenKalk = DummyData.GetRandom(40000, 60000), .NachKaErbracht = DummyData.GetRandom(30000, 50000),
                                                                                         .Projektart = lvarprojektart})

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK stays disabled until ClearContent finds a valid range. Both pickers allow dates up to 31
    ''' December of the current year.
    ''' </summary>
    Private Sub InitControls()
        Try
            Me.radbtnOK.IsEnabled = False
            Me.raddtpStart.DisplayDateStart = New Date(1989, 1, 1)
            Me.raddtpStart.DisplayDateEnd = New Date(DatePart(DateInterval.Year, Date.Today), 12, 31)
            Me.raddtpEnde.DisplayDateStart = New Date(1989, 1, 1)
            Me.raddtpEnde.DisplayDateEnd = New Date(DatePart(DateInterval.Year, Date.Today), 12, 31)

            ' Removing before adding keeps a single subscription even when Loaded fires more than
            ' once.
            RemoveHandler Main.MandantenWechsel, AddressOf Me.Initialize
            AddHandler Main.MandantenWechsel, AddressOf Me.Initialize
            Me.SetModus()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the grid when Main raises MandantenWechsel, so no figures from the previous selection
    ''' stay visible.
    ''' </summary>
    Private Sub Initialize(sender As Object, e As EventArgs)
        Call Me.SetItemSource(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the profit and loss chart from the shared list, one bar per row with the project
    ''' kind as category. The containers are emptied first so repeated calls replace the chart
    ''' instead of stacking charts.
    ''' </summary>
    Private Sub LoadChartProjektartenauswertungGewinnVerlust()
        Try
            Me.grdChartProjektartenauswertungGewinnVerlust.Children.Clear()
            Me.grdChartLegendeGewinnVerlust.Children.Clear()

            Dim radChart As New RadCartesianChart() With
                {.Palette = ChartPalettes.VisualStudio2013}

            Dim horizontalAxis As CategoricalAxis = New CategoricalAxis()
            Dim verticalAxis As LinearAxis = New LinearAxis()
            radChart.HorizontalAxis = horizontalAxis
            With radChart.HorizontalAxis
                .FontSize = 11
                .LabelFitMode = Telerik.Charting.AxisLabelFitMode.MultiLine
            End With
            radChart.VerticalAxis = verticalAxis

            Dim grid As CartesianChartGrid = New CartesianChartGrid()
            radChart.Grid = grid
            radChart.Grid.MajorLinesVisibility = GridLineVisibility.XY
            radChart.HorizontalAxis.LineThickness = 2
            radChart.VerticalAxis.LineThickness = 2

            Dim series As New BarSeries()
            Dim lc As SeriesLegendSettings = New SeriesLegendSettings With {.Title = "Gewinn-Verlust in €"}
            series.LegendSettings = lc
            For Each row In AppSettings.Projektauswertung
                series.DataPoints.Add(New CategoricalDataPoint() With {.Category = row.Projektart, .Value = row.VerlustGewinn})
            Next
            radChart.Series.Add(series)

            Me.grdChartProjektartenauswertungGewinnVerlust.Children.Add(radChart)

            'Legende
            Dim lvarLegende = New RadLegend() With
                {.VerticalAlignment = VerticalAlignment.Center}
            ' The legend takes its entries from the chart, so the series title set above is what
            ' it shows.
            lvarLegende.Items = radChart.LegendItems
            Me.grdChartLegendeGewinnVerlust.Children.Add(lvarLegende)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the wage value chart the same way as the profit and loss chart, with Lohnwerte as the
    ''' bar value; after grouping, each kind's bar is the sum over its projects.
    ''' </summary>
    Private Sub LoadChartProjektartenauswertungLohnwerte()
        Try
            Me.grdChartProjektartenauswertungLohnwerte.Children.Clear()
            Me.grdChartLegendeLohnwerte.Children.Clear()

            Dim radChart As New RadCartesianChart() With
                {.Palette = ChartPalettes.Summer}

            Dim horizontalAxis As CategoricalAxis = New CategoricalAxis()
            Dim verticalAxis As LinearAxis = New LinearAxis()
            radChart.HorizontalAxis = horizontalAxis
            With radChart.HorizontalAxis
                .FontSize = 11
                .LabelFitMode = Telerik.Charting.AxisLabelFitMode.MultiLine
            End With
            radChart.VerticalAxis = verticalAxis

            Dim grid As CartesianChartGrid = New CartesianChartGrid()
            radChart.Grid = grid
            radChart.Grid.MajorLinesVisibility = GridLineVisibility.XY
            radChart.HorizontalAxis.LineThickness = 2
            radChart.VerticalAxis.LineThickness = 2

            Dim series As New BarSeries()
            Dim lc As SeriesLegendSettings = New SeriesLegendSettings With {.Title = "Lohnwerte (verbuchte Stunden) aus NK"}
            series.LegendSettings = lc
            For Each row In AppSettings.Projektauswertung
                series.DataPoints.Add(New CategoricalDataPoint() With {.Category = row.Projektart, .Value = row.Lohnwerte})
            Next
            radChart.Series.Add(series)

            Me.grdChartProjektartenauswertungLohnwerte.Children.Add(radChart)

            'Legende
            Dim lvarLegende = New RadLegend() With
                {.VerticalAlignment = VerticalAlignment.Center}
            ' Links the legend to the new chart's items; the old legend was removed when the
            ' container was cleared above.
            lvarLegende.Items = radChart.LegendItems
            Me.grdChartLegendeLohnwerte.Children.Add(lvarLegende)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


#End Region

End Class
