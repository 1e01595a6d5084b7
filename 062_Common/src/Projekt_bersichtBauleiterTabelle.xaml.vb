Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Common.VB.Dialogs

Partial Public Class ProjektÜbersichtBauleiterTabelle
    ''' <summary>
    ''' Liste der Bauleiter
    ''' </summary>
    Private _Bauleiter As List(Of Bauleiter)
    ''' <summary>
    ''' Initialisierung der Steuerelemente
    ''' </summary>
    Private Sub ProjektÜbersichtBauleiterTabelle_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again whenever the control re-enters the visual tree. The dates and the
        ' export button are reset each time, but the site manager list is built only once.
        Initcontrols()
    End Sub
    ''' <summary>
    ''' Initialisierung der Steuerelemente
    ''' </summary>
    Private Sub InitControls()
        Try

            'Default Setzung des Zeitraums

            Dim dtmVon As Date = DateTimeFunctions.GetDatumErsterTagWoche(Date.Today)
            raddtpZeitraumVon.SelectedDate = dtmVon
            ' The default range is six months from the start of the current week. DateAdd clamps
            ' to the last day of a shorter month, so a start on the 31st ends on the 30th where
            ' that month has only 30 days.
            raddtpZeitraumBis.SelectedDate = DateAdd(DateInterval.Month, 6, dtmVon)

            'für den Ausdruck/Export wird das grid für PrintFunktion festgelegt
            GridPrintAndExport.GridToPrintOrExport = radgrdProjektÜbersichtBauleiter
            ' Export stays off until a query has filled the grid.
            radbtnExport.IsEnabled = False
            ' Bauleiter ermitteln, da zwar jemnad Bauleiter von einem Projekt sein kann, ohne das dies an 
            ' Zentrale(n) Position gespeichert ist, kann keine oberbauleitung die dort bauleitet, hat er dann einen eintrag an zentraler Position
            ' als Bauleiter für das (also dann oraktisch das eigene) Projekt
            If IsNothing(_Bauleiter) Then
                ' This list is fetched only once per control instance, so the checkbox choices
                ' survive later Loaded events.
                _Bauleiter = BZPData.ProjektData.GetDataBauleiter
                Me.radlstBauleiter.Items.Clear()
                If _Bauleiter.Count > 0 Then
                    For Each BauleiterLoop In _Bauleiter
                        Dim chk As New CheckBox()
                        chk.Content = BauleiterLoop.Name
                        ' The Tag carries the personnel number, which the OK handler matches back
                        ' to the list entry.
                        chk.Tag = BauleiterLoop.BauleiterPersNr
                        ' All site managers start out selected.
                        chk.IsChecked = True
                        Me.radlstBauleiter.Items.Add(chk)
                    Next
                End If

                ' Text im Button schreiben
                Me.radddbBauleiter.Content = IIf(_Bauleiter.Count > 0, " Auswahl Bauleiter ", " keine Bauleiter definiert! ")

            End If


        Catch excpt As Exception
            CdMsgBox.ShowErr(excpt, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' füllt den Gird neu falls sich die Projekte des Bauleiters wegen neu oder geändert haben anpassen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_radbtnOK_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click
        Dim prm As DialogParameters
        Try
            If _Bauleiter.Count = 0 Then
                prm = New DialogParameters()
                prm.Content = "Sie haben innerhalb der Projekte keine Bauleiter definiert."
                prm.Header = "Projektübersicht Bauleiter"
                RadWindow.Alert(prm)
                Exit Sub
            End If
            ' CheckState der ausgewählten Bauleiter (bzg. der Bauleiterauswahl) setzen
            For Each ColObj As CheckBox In radlstBauleiter.Items
                For Each BauleiterLoop In _Bauleiter
                    If BauleiterLoop.BauleiterPersNr = ColObj.Tag Then
                        BauleiterLoop.IsChecked = ColObj.IsChecked.Value
                        Exit For
                    End If
                Next
            Next

            ' Daten für den Grid festlegen
            Me.SetDataSourceProjektÜbersichtBauleiter()

        Catch excpt As Exception
            CdMsgBox.ShowErr(excpt, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Aufbau Dataresource für den Grid
    ''' </summary>
    Private Sub SetDataSourceProjektÜbersichtBauleiter()

        Try
            Dim strErrMsg As String = ""

            Dim dtmVon As Date
            Dim dtmBis As Date
            ' The typed text is parsed, not SelectedDate, so input not yet committed also counts.
            ' If either date does not parse, nothing happens and no message is shown.
            If Date.TryParse(raddtpZeitraumVon.CurrentDateTimeText, dtmVon) AndAlso
               Date.TryParse(raddtpZeitraumBis.CurrentDateTimeText, dtmBis) Then

                ' Equal start and end dates are accepted.
                If dtmVon > dtmBis Then
                    Dim prm = New DialogParameters()
                    prm.Content = "ungültiger Beobachtungszeitraum: " & dtmVon.ToString("dd.MM.yy") & " - " & dtmBis.ToString("dd.MM.yy")
                    prm.Header = "prüfe Beobachtungszeitraum..."

                    RadWindow.Alert(prm)
                    Exit Sub
                End If

                Dim lstProjekte As List(Of CommonPlanBZP.DataObjects.Bauphase) = BZPData.ProjektData.GetDataProjektÜbersichtBauleiter(strErrMsg, dtmVon, dtmBis, _Bauleiter)

                ' A non-empty strErrMsg means the query failed. The grid and the export button
                ' keep their previous state.
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim prm = New DialogParameters()
                    Dim tb As TextBlock = New TextBlock
                    tb.Text = "Beschreibung: " & strErrMsg
                    tb.TextWrapping = TextWrapping.Wrap
                    tb.Width = 300
                    prm.Content = tb
                    prm.Header = "Projektübersicht Bauleiter"
                    RadWindow.Alert(prm)
                    Exit Sub
                Else
                    ' With no matching rows, the previous grid content is left in place.
                    If lstProjekte.Count = 0 Then
                        Dim prm = New DialogParameters()
                        Dim tb As TextBlock = New TextBlock
                        tb.Text = "Für die ausgewählten Auswahlkriterien (Zeitraum bzw. Bauleiter) liegen keine Projektdaten vor."
                        tb.TextWrapping = TextWrapping.Wrap
                        tb.Width = 300
                        prm.Content = tb
                        prm.Header = "Projektübersicht Bauleiter"
                        RadWindow.Alert(prm)
                        Exit Sub
                    End If

                    ' The descriptor is added only once, so repeated OK clicks don't stack
                    ' identical groupings.
                    If radgrdProjektÜbersichtBauleiter.GroupDescriptors.Count = 0 Then
                        radgrdProjektÜbersichtBauleiter.GroupDescriptors.Add(New Telerik.Windows.Controls.GridView.ColumnGroupDescriptor() With {
                        .Column = radgrdProjektÜbersichtBauleiter.Columns("Bauleiter"),
                                .SortDirection = System.ComponentModel.ListSortDirection.Ascending,
                                .DisplayContent = " Bauleiter "
                    })

                    End If

                    radgrdProjektÜbersichtBauleiter.ItemsSource = lstProjekte

                    If Not IsNothing(lstProjekte) AndAlso lstProjekte.Count > 0 Then
                        radbtnExport.IsEnabled = True
                    Else
                        radbtnExport.IsEnabled = False
                    End If

                End If
            End If

        Catch excpt As Exception
            CdMsgBox.ShowErr(excpt, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' bei Änderung des Zeitraums müssen die Daten neu geholt werden, dazu wird die Datenquelle des Grids auf Nothing gesetzt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_raddtpZeitraum_KeyDown(sender As Object, e As KeyEventArgs) Handles raddtpZeitraumVon.KeyDown,
                                                                                     raddtpZeitraumBis.KeyDown

        Try
            ' bei Änderung des Zeitraums müssen die Daten neu geholt werden, dazu wird die Datenquelle des Grids auf Nothing gesetzt
            If Not IsNothing(radgrdProjektÜbersichtBauleiter.ItemsSource) Then
                ' Typing in either picker clears the grid, so rows are never shown under a range
                ' they were not queried for.
                radgrdProjektÜbersichtBauleiter.ItemsSource = Nothing
            End If
        Catch excpt As Exception
            CdMsgBox.ShowErr(excpt, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' bei Änderung des Zeitraums müssen die Daten neu geholt werden, dazu wird die Datenquelle des Grids auf Nothing gesetzt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_raddtpZeitraum_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles raddtpZeitraumVon.SelectionChanged,
                                                                                                               raddtpZeitraumBis.SelectionChanged

        Try
            ' bei Änderung des Zeitraums müssen die Daten neu geholt werden, dazu wird die Datenquelle des Grids auf Nothing gesetzt
            If Not IsNothing(radgrdProjektÜbersichtBauleiter.ItemsSource) Then
                radgrdProjektÜbersichtBauleiter.ItemsSource = Nothing
            End If
        Catch excpt As Exception
            CdMsgBox.ShowErr(excpt, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Druck- und Exportformat für den Grid festlegen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_radbtnExport_Click(sender As Object, e As RoutedEventArgs) Handles radbtnExport.Click

        Try

            ' This handler only sets the shared format definitions. The grid was registered in
            ' InitControls.
            GridPrintFormatDefinition.PageOrientation = PageOrientation.Landscape
            GridPrintFormatDefinition.PageMargins = New Telerik.Windows.Documents.Layout.Padding(50, 50, 20, 50)


            ' Each UniqueName must match a column UniqueName in the XAML. The visible widths add
            ' up to 90+90+250+100+200 = 730.
            Dim lstColsNew As New List(Of ColumnInfo)

            ' Bauleiter is left out of the columns, while the grid still groups by it.
            lstColsNew.Add(New ColumnInfo With {.UniqueName = "Bauleiter", .IsVisible = False, .Header = "", .ColWidth = 0})
            lstColsNew.Add(New ColumnInfo With {.UniqueName = "Beginn", .IsVisible = True, .Header = "Beginn", .ColWidth = 90})
            lstColsNew.Add(New ColumnInfo With {.UniqueName = "Ende", .IsVisible = True, .Header = "Ende", .ColWidth = 90})
            lstColsNew.Add(New ColumnInfo With {.UniqueName = "Kunde", .IsVisible = True, .Header = "Kunde", .ColWidth = 250})
            lstColsNew.Add(New ColumnInfo With {.UniqueName = "PrjNr", .IsVisible = True, .Header = "Prj-Nr.", .ColWidth = 100})

            lstColsNew.Add(New ColumnInfo With {.UniqueName = "Bauphase", .IsVisible = True, .Header = "Bauphase", .ColWidth = 200})
            lstColsNew.Add(New ColumnInfo With {.UniqueName = "Resourcen", .IsVisible = False, .Header = "Resourcen", .ColWidth = 150})

            GridPrintFormatDefinition.ColumnInfos = lstColsNew

        Catch excpt As Exception
            CdMsgBox.ShowErr(excpt, "", MessageBoxButton.OK)
        End Try

    End Sub
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf spezifischer User Controls hinzu.

        AddHandler GridPrintAndExport.Busy, AddressOf BusyEvent
    End Sub

    Private Sub BusyEvent(pbolIsBusy As Boolean, e As EventArgs)
        If pbolIsBusy Then
            ' The wait cursor is shown while GridPrintAndExport reports Busy.
            Me.Cursor = System.Windows.Input.Cursors.Wait
        Else
            ' Nothing restores the cursor inherited from the parent rather than forcing the arrow.
            Me.Cursor = Nothing
        End If

    End Sub
End Class
