' Shows school holidays and public holidays for one of three years around the current one, as
' grids and as selected days in a calendar. InitControls fills the year box and loads the chosen
' year. After that, every year change reloads through SetTermineFerien. SetTermineFerien clears
' the calendar, marks each holiday range, and then calls SetTermineFeiertage, which only adds the
' public holidays. Both lookups use the company's NKZ and Bundesland from AppSettings.
Imports System.Collections.Generic
Imports DataObjects
Imports Telerik.Windows.Controls
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.Calendar
Imports System.Windows
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP

Public Class Ferienzeiten

#Region "Declarations"

    ''' <summary>
    ''' Stays False while InitControls runs, so the SelectionChanged raised by setting SelectedIndex
    ''' does not load the data a second time.
    ''' </summary>
    Private _bolLoaded As Boolean = False

#End Region

#Region "Properties"

#End Region

#Region "Methods"

    Private Sub InitControls()
        Try

            With radcboJahr
                .Items.Clear()

                ' Content shows the year as text and Tag holds it as a number. If the current year
                ' is Y, the items are Y-1, Y and Y+1.
                .Items.Add(New RadComboBoxItem() With {.Content = (DatePart(DateInterval.Year, DateTime.Today) - 1).ToString, .Tag = (DatePart(DateInterval.Year, DateTime.Today) - 1)})
                .Items.Add(New RadComboBoxItem() With {.Content = (DatePart(DateInterval.Year, DateTime.Today)).ToString, .Tag = (DatePart(DateInterval.Year, DateTime.Today))})
                .Items.Add(New RadComboBoxItem() With {.Content = (DatePart(DateInterval.Year, DateTime.Today) + 1).ToString, .Tag = (DatePart(DateInterval.Year, DateTime.Today) + 1)})
                ' Index 1 preselects the current year.
                .SelectedIndex = 1

            End With

            SetTermineFerien()

            ' Set only after the first load, so from now on selection changes reload the data.
            _bolLoaded = True

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub SetTermineFerien()
        Try
            Me.Cursor = Input.Cursors.Wait

            'Kalender auf angewähltes Jahr stellen
            Dim dtmDate = New DateTime(radcboJahr.SelectedItem.tag, 1, 1)
            ' The calendar jumps to January 1 of the year taken from the selected item's Tag.
            radcalFerien.DisplayDate = dtmDate

            'Ferienzeiten eintragen
            Dim objListSchulferien As List(Of DataObjectFerienkalender) = PlanData.ProjektData.GetDataFerienkalender(AppSettings.FirmenAdresse.NKZ, AppSettings.FirmenAdresse.Bundesland, radcboJahr.SelectedItem.tag)
            ' An empty list only shows a notice. The grid and calendar below are still reset, so
            ' they end up empty.
            If objListSchulferien.Count = 0 Then
                MessageBox.Show("Für das Jahr: " & radcboJahr.SelectedItem.tag.ToString & " sind keine Ferienzeiten hinterlegt.", "", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
            'neue Schulferien eintragen
            radgrdFerien.ItemsSource = objListSchulferien
            With radcalFerien
                ' Clearing here also removes public holidays marked for the previous year, because
                ' SetTermineFeiertage never clears.
                .SelectedDates.Clear()
                For Each objSchulferien As DataObjectFerienkalender In objListSchulferien
                    Dim dtmDate2 As DateTime = objSchulferien.DatumVon
                    ' The range is inclusive. A range from day 1 to day 3 marks three dates, and
                    ' if DatumBis is before DatumVon nothing is added.
                    While dtmDate2 <= objSchulferien.DatumBis
                        .SelectedDates.Add(dtmDate2)
                        dtmDate2 = DateAdd(DateInterval.Day, 1, dtmDate2)
                    End While
                Next
            End With

            ' Called last because it appends to SelectedDates without clearing.
            SetTermineFeiertage()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Restores the cursor even if loading fails.
            Me.Cursor = Nothing
        End Try

    End Sub

    Private Sub SetTermineFeiertage()
        Try
            'Feiertage eintragen
            Dim lstFeiertage As List(Of DataObjectFeiertag) = CommonPlanBZP.Classes.FeiertageXML.GetDataFeiertage(AppSettings.FirmenAdresse.NKZ, AppSettings.FirmenAdresse.Bundesland, radcboJahr.SelectedItem.tag)
            For Each objFeiertag As DataObjectFeiertag In lstFeiertage
                ' Added on top of the school holiday days, with no check for dates already
                ' selected.
                radcalFerien.SelectedDates.Add(objFeiertag.Datum)
            Next
            radgrdFeiertage.ItemsSource = lstFeiertage

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Form Events"

    Private Sub Event_Ferienzeiten_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radcboJahr_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboJahr.SelectionChanged
        Try
            ' Ignores the change raised during InitControls.
            If _bolLoaded Then

                SetTermineFerien()

            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_btnExit_Click(sender As Object, e As RoutedEventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

#End Region

End Class
