' Code-behind for a year-overview view that shows project items on a Telerik timeline, with
' weekend and holiday annotations. SetDataJahresübersicht loads the items for a period that starts
' at the first day of the current week and runs for the number of weeks on the slider. It caches
' the items in _JahresübersichtItems. The slider handler reuses that cache and only recomputes the
' period and annotations, while the refresh button reloads the items.
Imports System.Dynamic
Imports System.Windows
Imports System.Windows.Controls
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls

Partial Public Class Jahresübersicht

    ''' <summary>
    ''' Holds the items from the last SetDataJahresübersicht call; the slider handler rebinds them
    ''' without reloading, so it is Nothing until that method has run.
    ''' </summary>
    Private _JahresübersichtItems As List(Of Item)

    Private Sub Event_RadTimeline_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs)
        Try
            Dim trl = TryCast(sender, RadTimeline)
            Dim x = trl.SelectedItem
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            Exit Sub
        End Try


    End Sub

    Private Sub Event_Jahresübersicht_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub

    Public Sub SetDataJahresübersicht()
        Try
            Dim pDatumVon = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(DateTime.Today)

            ' The slider value counts weeks, so a value of 4 ends the period 28 days after
            ' pDatumVon.
            Dim pDatumBis = DateAdd(DateInterval.Day, radsldÜbersichtWochen.Value * 7, pDatumVon)

            ' The Finally block resets the wait cursor whether loading succeeds or fails.
            Me.Cursor = System.Windows.Input.Cursors.Wait
            txbInfos.Text = "Projektübersicht Zeitraum: " + pDatumVon.ToString("dd.MM.yy") + "-" + pDatumBis.ToString("dd.MM.yy")


            _JahresübersichtItems = PlanData.ProjektData.GetDataProjektÜbersicht(pDatumVon, pDatumBis, Nothing)


            With radtliJahresübersicht
                .PeriodStart = pDatumVon
                .PeriodEnd = pDatumBis
                ' The scrollable range extends one year before and one year after the data period.
                .VisiblePeriodStart = DateAdd(DateInterval.Year, -1, pDatumVon)
                .VisiblePeriodEnd = DateAdd(DateInterval.Year, 1, pDatumBis)
                .ItemsSource = _JahresübersichtItems
                ' Must come after PeriodStart and PeriodEnd are set, because
                ' CreateAnnotationsSource reads its range back from the timeline.
                .AnnotationsSource = CreateAnnotationsSource()
            End With
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            Exit Sub
        Finally
            Me.Cursor = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Builds highlight entries for weekends and holidays across the timeline's current period; on
    ''' an exception it shows the error and returns Nothing.
    ''' </summary>
    Private Function CreateAnnotationsSource() As List(Of Item)
        Try
            Dim pItems As New List(Of Item)
            Dim pDatumVon = radtliJahresübersicht.PeriodStart
            Dim pDatumBis = radtliJahresübersicht.PeriodEnd

            Dim pDatum = pDatumVon
            Dim pFeiertag As CommonPlanBZP.DataObjects.DataObjectFeiertag
            ' Holidays are checked first. A holiday gets a 24-hour entry and advances one day; a
            ' Saturday holiday gets a 48-hour entry and advances two days, so the Sunday after it
            ' is marked as well.
            While pDatum <= pDatumBis

                pFeiertag = Nothing
                ' Without a holiday list, only Saturdays are marked.
                If Not IsNothing(AppSettings.Feiertage) Then
                    ' Matches on exact equality, so a holiday is found only if its Datum equals
                    ' pDatum including the time part.
                    pFeiertag = AppSettings.Feiertage.Find(Function(f) f.Datum = pDatum)
                End If


                If Not IsNothing(pFeiertag) Then
                    Dim Newitem As New Item() With {
                        .DatumVon = pDatum,
                        .Dauer = New TimeSpan(If(Weekday(pDatum) = vbSaturday, 48, 24), 0, 0),
                        .ZIndex = 100
                    }
                    pItems.Add(Newitem)
                    pDatum = DateAdd(DateInterval.Day, If(Weekday(pDatum) = vbSaturday, 2, 1), pDatum)
                    Continue While
                End If

                ' A Saturday gets one 48-hour block covering the weekend, and the loop then jumps
                ' to Monday. For example, starting on a Monday, the sixth step reaches Saturday
                ' and continues on the following Monday. A Sunday at the very start of the period
                ' is never reached from a Saturday, so it gets no entry.
                If Weekday(pDatum) = vbSaturday Then
                    Dim Newitem As New Item() With {
                    .DatumVon = pDatum,
                    .Dauer = New TimeSpan(48, 0, 0),
                    .ZIndex = 100
                }
                    pItems.Add(Newitem)
                    pDatum = DateAdd(DateInterval.Day, 2, pDatum)
                    Continue While
                End If

                pDatum = DateAdd(DateInterval.Day, 1, pDatum)

            End While

            Return pItems

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            Exit Function
        End Try
    End Function

    Private Sub Event_btnRefresh_Click(sender As Object, e As RoutedEventArgs) Handles btnRefresh.Click
        Try
            ' Reloads the items from the data layer, unlike a slider change.
            SetDataJahresübersicht()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            Exit Sub
        End Try

    End Sub

    Private Sub Event_radsldÜbersichtWochen_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles radsldÜbersichtWochen.ValueChanged
        Dim pDatumVon = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(DateTime.Today)
        Dim pDatumBis = DateAdd(DateInterval.Day, radsldÜbersichtWochen.Value * 7, pDatumVon)
        Try
            ' Guards against the value changing before the timeline control exists.
            If IsNothing(radtliJahresübersicht) Then Exit Sub
            With radtliJahresübersicht
                .PeriodStart = pDatumVon
                .PeriodEnd = pDatumBis
                .VisiblePeriodStart = DateAdd(DateInterval.Year, -1, pDatumVon)
                .VisiblePeriodEnd = DateAdd(DateInterval.Year, 1, pDatumBis)
                ' Rebinds the cached items without querying again, so the items may not cover a
                ' wider period until Refresh is pressed.
                .ItemsSource = _JahresübersichtItems
                .AnnotationsSource = CreateAnnotationsSource()
            End With

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            Exit Sub
        End Try

    End Sub

End Class
