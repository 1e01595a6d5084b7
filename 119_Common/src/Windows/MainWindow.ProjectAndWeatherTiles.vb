' Refreshes the main window's dashboard tiles from freshly loaded data: today's appointments,
' projects and repairs, maintenance projects, invoices to check, and a row of weather days. Each
' method first stores its argument in a shared AppSettings data context, then rebinds the matching
' user control's grid and rebuilds a summary list box and count label from that stored context
' rather than from the parameter. Nothing is replaced by an empty collection everywhere except for
' the invoices, which are copied into an existing context. Every method catches any exception and
' reports it through CdMsgBox.ShowErr instead of letting it propagate, so a failed refresh leaves
' the tile partly updated.
Imports Dokumentenmanagement.API
Imports Common.VB
Imports Common.VB.Converters
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Geocoding.Google
Imports Hardcodet.Wpf.TaskbarNotification
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Transactions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Classes


Namespace Windows
Partial Public Class MainWindow
    Inherits Global.System.Windows.Window
    Implements IViewStateManagerClient

#Region " VIEWMODEL "

#Region " UI Funktionen "

    ''' <summary>
    ''' Stores the appointments, lets ucTermine reload its own source, then lists only appointments
    ''' whose calendar-day span covers today. For example, one starting yesterday at 09:00 and
    ''' ending tomorrow at 17:00 is listed as "Bezeichnung (09:00 bis 17:00)".
    ''' </summary>
    Private Sub UIAktualisierenOutlookTermine(pOutlookTermine As Classes.Termine)
        Dim dateHeute As Date
        Try
            AppSettings.OutlookDataContext = If(pOutlookTermine Is Nothing, New Classes.Termine, pOutlookTermine)

            ' Rebuilt from year, month and day so the value is today at midnight; comparisons
            ' below are then by calendar day only.
            dateHeute = New DateTime(
                DatePart(DateInterval.Year, Date.Today),
                DatePart(DateInterval.Month, Date.Today),
                DatePart(DateInterval.Day, Date.Today)
            )

            Me.ucTermine.GetAppointmentSourceFromTermineOutlook()
            Me.radlstTermine.Items.Clear()
            For Each oTermin As Classes.Termin In AppSettings.OutlookDataContext.Liste
                ' Start and end are truncated the same way, so an appointment today at 15:00
                ' compares equal to today instead of later than it.
                Dim dateStart As Date = New Date(
                    DatePart(DateInterval.Year, oTermin.StartZeit),
                    DatePart(DateInterval.Month, oTermin.StartZeit),
                    DatePart(DateInterval.Day, oTermin.StartZeit)
                )
                Dim dateEnde As Date = New Date(
                    DatePart(DateInterval.Year, oTermin.EndeZeit),
                    DatePart(DateInterval.Month, oTermin.EndeZeit),
                    DatePart(DateInterval.Day, oTermin.EndeZeit)
                )

                ' Inclusive on both ends: single-day appointments today match, and so do multi-day
                ' ones that began earlier or end later.
                If dateStart <= dateHeute AndAlso dateEnde >= dateHeute Then
                    Dim strZeile As String = oTermin.Bezeichnung
                    If oTermin.IsAllDayEvent Then
                        strZeile &= " (Ganztägiges Ereignis)"
                    Else
                        ' Shows clock times only, so a multi-day appointment displays its first
                        ' day's start and last day's end time without dates.
                        strZeile &= " (" & oTermin.StartZeit.ToString("HH:mm") & " bis " & oTermin.EndeZeit.ToString("HH:mm") & ")"
                    End If
                    Me.radlstTermine.Items.Add(New RadListBoxItem() With {.Content = strZeile})
                End If
            Next

            ' Counts list box entries, meaning only today's appointments, not the whole context;
            ' the count can never be negative, so the three cases cover every value.
            Select Case Me.radlstTermine.Items.Count
                Case 0
                    Me.lblTermine.Content = "Heute: keine Termine"
                Case 1
                    Me.lblTermine.Content = "Heute: ein Termin"
                Case Is > 1
                    Me.lblTermine.Content = "Heute: " & Me.radlstTermine.Items.Count.ToString() & " Termine"
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the projects, rebinds the project grid in ucProjekte, and fills the summary list with
    ''' one "PrjNr (PrjSuchbegriff)" line per project.
    ''' </summary>
    Private Sub UIAktualisierenProjekte(pProjekte As Classes.Projekte)
        Dim intAnzahlProjekte As Integer
        Try
            AppSettings.ProjekteDataContext = If(pProjekte Is Nothing, New Classes.Projekte, pProjekte)
            With Me.ucProjekte.radgrdPrjRep
                .DataContext = AppSettings.ProjekteDataContext
                .Rebind()
            End With
            ' Cleared before the count check so the zero case ends with an empty list rather than
            ' stale entries.
            Me.radlstPrjRep.Items.Clear()

            intAnzahlProjekte = AppSettings.ProjekteDataContext.Liste.Count
            ' Unlike the appointments tile, the label reflects the full list count, not a filtered
            ' subset.
            Select Case intAnzahlProjekte
                Case 0
                    Me.lblPrjRep.Content = "keine Projekte bzw. Reparaturen"
                Case 1
                    Me.lblPrjRep.Content = "ein Projekt bzw. Reparatur"
                    ' The single-project case adds the entry at index 0 directly; the result
                    ' matches what the loop in the next case would produce.
                    Me.radlstPrjRep.Items.Add(New RadListBoxItem() With {
                                              .Content = AppSettings.ProjekteDataContext.Liste(0).PrjNr & " (" & AppSettings.ProjekteDataContext.Liste(0).PrjSuchbegriff & ")"})
                Case Is > 1
                    Me.lblPrjRep.Content = AppSettings.ProjekteDataContext.Liste.Count.ToString() & " Projekte bzw. Reparaturen"
                    For Each oProjekt As Classes.Projekt In AppSettings.ProjekteDataContext.Liste
                        Me.radlstPrjRep.Items.Add(New RadListBoxItem() With {
                                                  .Content = oProjekt.PrjNr & " (" & oProjekt.PrjSuchbegriff & ")"})
                    Next
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Invoices are refilled into the existing RechPruefDataContext instead of replacing it, so the
    ''' object assigned as DataContext stays the same instance. A missing context raises an
    ''' exception that is caught below and shown to the user.
    ''' </summary>
    Private Sub UIAktualisierenRechPruef(pRechnungen As Classes.LieferantenBuchungen)
        Try
            If IsNothing(AppSettings.RechPruefDataContext) Then
                Throw New NullReferenceException("AppSettings.RechPruefDataContext == NULL")
            End If

            Me.radtivitmRechPruef.DataContext = AppSettings.RechPruefDataContext
            ' Cleared before adding, so each call shows exactly the passed invoices rather than
            ' appending to the previous set. A Nothing argument fails at the next line after this
            ' clear, leaving the list empty.
            AppSettings.RechPruefDataContext.Clear()

            ' ToList takes a snapshot of the passed list before adding each invoice to the
            ' context's list.
            pRechnungen.Liste.ToList.ForEach(Sub(r) AppSettings.RechPruefDataContext.Liste.Add(r))
            ' Refreshed once, after all invoices have been added.
            AppSettings.RechPruefDataContext.QCV.Refresh()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the project tile, applied to maintenance projects and the ucWartungen grid.
    ''' </summary>
    Private Sub UIAktualisierenWartungen(oWartungen As Classes.Projekte)
        Try
            AppSettings.WartungenDataContext = If(oWartungen Is Nothing, New Classes.Projekte, oWartungen)
            With Me.ucWartungen.radgrdWartung
                .DataContext = AppSettings.WartungenDataContext
                .Rebind()
            End With
            Me.radlstWartung.Items.Clear()

            Select Case AppSettings.WartungenDataContext.Liste.Count
                Case 0
                    Me.lblWartung.Content = "keine Wartungsprojekte"
                Case 1
                    Me.lblWartung.Content = "ein Wartungsprojekt"
                    ' Here the single-item case also loops; with one entry it adds exactly one
                    ' line.
                    For Each oProjekt As Classes.Projekt In AppSettings.WartungenDataContext.Liste
                        Me.radlstWartung.Items.Add(New RadListBoxItem() With {
                                                   .Content = oProjekt.PrjNr & " (" & oProjekt.PrjSuchbegriff & ")"})
                    Next
                Case Is > 1
                    Me.lblWartung.Content = AppSettings.WartungenDataContext.Liste.Count.ToString() & " Wartungsprojekte"
                    For Each oProjekt As Classes.Projekt In AppSettings.WartungenDataContext.Liste
                        Me.radlstWartung.Items.Add(New RadListBoxItem() With {
                                                   .Content = oProjekt.PrjNr & " (" & oProjekt.PrjSuchbegriff & ")"})
                    Next
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one five-row column per weather day in stpWeather: date, 48x48 icon, weather text,
    ''' temperature and precipitation. With no data a single placeholder column is shown instead.
    ''' </summary>
    Private Sub UIAktualisierenWetter(pWetterInfos As Classes.WetterInfos)
        Dim strPathBase As String
        Dim grdWettertag As Grid
        Dim txbInfos As TextBlock
        Dim brdWeatherIcon As Border
        Dim txbWetterText As TextBlock
        Dim txbTemperatur As TextBlock
        Dim txbNiederschlag As TextBlock
        Dim bmpWeatherIcon As BitmapImage

        Try
            ' Because Nothing is replaced here, the first IsNothing test below cannot match; the
            ' empty branch is reached through a Nothing or empty Liste.
            AppSettings.WetterDataContext = If(pWetterInfos Is Nothing, New Classes.WetterInfos, pWetterInfos)
            grdWettertag = New Grid

            ' Cleared first so repeated refreshes replace the columns instead of stacking new ones
            ' after old ones.
            Me.stpWeather.Children.Clear()
            If IsNothing(AppSettings.WetterDataContext) OrElse
                IsNothing(AppSettings.WetterDataContext.Liste) OrElse
                AppSettings.WetterDataContext.Liste.Count = 0 Then

                grdWettertag = New Grid With {.Margin = New Thickness(5, 0, 0, 0)}
                txbInfos = New TextBlock With {
                    .Text = String.Empty,
                    .Margin = New Thickness(5, 0, 0, 0),
                    .VerticalAlignment = VerticalAlignment.Center,
                    .HorizontalAlignment = HorizontalAlignment.Center
                }
                ' Relative pack-style resource path to the "not available" icon used for the
                ' placeholder.
                strPathBase = "/IxtaRex;Component/Graphics/WeatherIcons/na.png"
                brdWeatherIcon = New Border With {
                    .Height = 48,
                    .Width = 48,
                    .Background = Brushes.SkyBlue
                }
                brdWeatherIcon.Child = New Image With {
                    .Stretch = Stretch.Uniform,
                    .Source = New BitmapImage(New Uri(strPathBase, UriKind.Relative))
                }
                ' The red notice is split across the text and temperature rows, reading " es
                ' liegen keine " above " Wetterinformationen vor! ".
                txbWetterText = New TextBlock With {
                    .Text = " es liegen keine ",
                    .Foreground = New SolidColorBrush(Colors.Red),
                    .Margin = New Thickness(5, 0, 0, 0),
                    .VerticalAlignment = VerticalAlignment.Center,
                    .HorizontalAlignment = HorizontalAlignment.Center
                }
                txbTemperatur = New TextBlock With {
                    .Text = " Wetterinformationen vor! ",
                    .Foreground = New SolidColorBrush(Colors.Red),
                    .Margin = New Thickness(5, 0, 0, 0),
                    .VerticalAlignment = VerticalAlignment.Center,
                    .HorizontalAlignment = HorizontalAlignment.Center
                }
                txbNiederschlag = New TextBlock With {
                    .Text = String.Empty,
                    .Margin = New Thickness(5, 0, 0, 0),
                    .VerticalAlignment = VerticalAlignment.Center,
                    .HorizontalAlignment = HorizontalAlignment.Center
                }

                ' Five rows are added in the same order as the SetRow indices 0 to 4; adding fewer
                ' rows would make later children fall into the last existing row.
                With grdWettertag
                    .RowDefinitions.Add(New RowDefinition()) ' Info
                    .RowDefinitions.Add(New RowDefinition()) 'BildWetter
                    .RowDefinitions.Add(New RowDefinition()) ' Wettertext
                    .RowDefinitions.Add(New RowDefinition()) ' Temperatur
                    .RowDefinitions.Add(New RowDefinition()) 'Niederschlag

                    Grid.SetRow(txbInfos, 0)
                    Grid.SetRow(brdWeatherIcon, 1)
                    Grid.SetRow(txbWetterText, 2)
                    Grid.SetRow(txbTemperatur, 3)
                    Grid.SetRow(txbNiederschlag, 4)

                    .Children.Add(txbInfos)
                    .Children.Add(brdWeatherIcon)
                    .Children.Add(txbWetterText)
                    .Children.Add(txbTemperatur)
                    .Children.Add(txbNiederschlag)
                End With

                Me.stpWeather.Children.Add(grdWettertag)

            Else
                ' Columns are appended in list order, so the first WetterInfo appears leftmost or
                ' topmost depending on the stack panel's orientation.
                For Each oWetterdaten As Classes.WetterInfo In AppSettings.WetterDataContext.Liste
                    grdWettertag = New Grid With {.Margin = New Thickness(5, 0, 0, 0)}

                    txbInfos = New TextBlock With {
                        .Text = " " & oWetterdaten.Datum & " ",
                        .Margin = New Thickness(5, 0, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }

                    strPathBase = "/IxtaRex;Component/Graphics/WeatherIcons"
                    ' A new converter is created for each day, with the na.png image as its
                    ' FallbackValue, and turns WetterIconData into the icon; the other Convert
                    ' arguments are passed as Nothing. DirectCast throws if the result is not a
                    ' BitmapImage, which aborts the remaining days via the catch below.
                    bmpWeatherIcon = DirectCast(New ByteArrayToImageConverter() With {.FallbackValue = New BitmapImage(New Uri(String.Format("{0}/na.png", strPathBase), UriKind.Relative))}.Convert(
                        oWetterdaten.WetterIconData,
                        Nothing,
                        Nothing,
                        Nothing
                    ), BitmapImage)

                    ' Fixed 48x48 sky-blue tile; Stretch.Uniform keeps the icon's aspect ratio
                    ' inside it.
                    brdWeatherIcon = New Border With {
                        .Height = 48,
                        .Width = 48,
                        .Background = Brushes.SkyBlue
                    }
                    brdWeatherIcon.Child = New Image With {
                        .Stretch = Stretch.Uniform,
                        .Source = bmpWeatherIcon
                    }
                    txbWetterText = New TextBlock With {
                        .Text = " " & oWetterdaten.WetterText & " ",
                        .Margin = New Thickness(5, 0, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }
                    txbTemperatur = New TextBlock With {
                        .Text = " " & oWetterdaten.Temperatur & " ",
                        .Margin = New Thickness(5, 0, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }
                    txbNiederschlag = New TextBlock With {
                        .Text = " " & oWetterdaten.Niederschlag & " ",
                        .Margin = New Thickness(5, 0, 0, 0),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center
                    }

                    With grdWettertag
                        .RowDefinitions.Add(New RowDefinition()) ' Info
                        .RowDefinitions.Add(New RowDefinition()) 'BildWetter
                        .RowDefinitions.Add(New RowDefinition()) ' Wettertext
                        .RowDefinitions.Add(New RowDefinition()) ' Temperatur
                        .RowDefinitions.Add(New RowDefinition()) 'Niederschlag

                        Grid.SetRow(txbInfos, 0)
                        Grid.SetRow(brdWeatherIcon, 1)
                        Grid.SetRow(txbWetterText, 2)
                        Grid.SetRow(txbTemperatur, 3)
                        Grid.SetRow(txbNiederschlag, 4)

                        .Children.Add(txbInfos)
                        .Children.Add(brdWeatherIcon)
                        .Children.Add(txbWetterText)
                        .Children.Add(txbTemperatur)
                        .Children.Add(txbNiederschlag)
                    End With

                    ' Each day's grid is added only after all five children are placed, so a
                    ' failure partway through a day leaves that day's column out entirely.
                    Me.stpWeather.Children.Add(grdWettertag)
                Next
            End If

        Catch ex As Exception
            ' Days already added before an exception remain visible, so the strip can show only
            ' some of the days.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#End Region

End Class
End Namespace
