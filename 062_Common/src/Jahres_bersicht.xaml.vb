' Builds a timeline of Bauphase entries that lie inside a window starting at the date from
' DateTimeFunctions.GetDatumErsterTagWoche for today and spanning the slider's number of weeks,
' optionally filtered by AppSettings.BauleiterPersNr. SetDataJahresübersicht fills the item list
' and configures radtliJahresübersicht. It then calls CreateAnnotationsSource, which reads the
' period just set and marks weekends and entries from AppSettings.Feiertage. The refresh button
' always rebuilds the timeline, while a slider change rebuilds it only after a first build has
' run. Item carries both the phase bars and the annotations.
Imports System.Windows
Imports System.Windows.Media
Imports Telerik.Windows.Controls

Public Class Jahresübersicht

    ''' <summary>
    ''' Stays Nothing until SetDataJahresübersicht first runs, so the slider handler can tell
    ''' whether a build has already happened; each build replaces it with a new list.
    ''' </summary>
    Private _JahresübersichtItems As List(Of Item)

    Private Sub Event_RadTimeline_SelectionChanged(sender As Object, e As SelectionChangeEventArgs)
        Try
            Dim timeline As RadTimeline = TryCast(sender, RadTimeline)
            Dim item As Object = timeline.SelectedItem
            If item IsNot Nothing Then

            End If
        Catch ex As Exception
            ' As in every handler here, exceptions are shown in a message box and not passed on.
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_Jahresübersicht_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static IsLoaded As Boolean = False
        Try

            ' In the designer the handler returns before any runtime state is touched.
            If System.ComponentModel.DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then
                Return
            End If

            If Not IsLoaded Then

                IsLoaded = True
            End If

        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub SetDataJahresübersicht()
        Try
            Dim bauleiterPersNr As String = AppSettings.BauleiterPersNr
            ' An empty PersNr means no filter, and strBauleiter then stays empty so the final text
            ' shows "alle".
            Dim strBauleiter As String = IIf(String.IsNullOrEmpty(bauleiterPersNr), "", AppSettings.GetBauleiterFromPersNr(bauleiterPersNr))
            Dim datum As Date = DateTimeFunctions.GetDatumErsterTagWoche(Date.Today)
            ' The window is the slider value times seven days after the start, e.g. a value of 4
            ' gives an end 28 days later.
            Dim datumEnde As Date = DateAdd(DateInterval.Day, radsldÜbersichtWochen.Value * 7, datum)
            ' The wait cursor is reset in Finally, so it is cleared even when loading fails.
            Me.Cursor = Input.Cursors.Wait


            ' This interim text is replaced after a successful build, so it only remains if an
            ' exception occurs.
            txbInfos.Text = "Projektübersicht Zeitraum: " & datum.ToString("dd.MM.yy") & "-" & datumEnde.ToString("dd.MM.yy")

            Me.DataContext = Nothing
            _JahresübersichtItems = New List(Of Item)
            For Each bauphase As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
                ' Only phases lying wholly inside the window are kept; a phase that starts before
                ' datum or ends after datumEnde is dropped entirely.
                If bauphase.Beginn >= datum And bauphase.Ende <= datumEnde Then
                    Dim isShow As Boolean = False
                    If String.IsNullOrEmpty(bauleiterPersNr) Then
                        isShow = True
                    Else
                        'prüfen auf Bauleiter PersNr
                        Dim persNr As String = ""
                        Dim _Bauleiter As String = AppSettings.GetBauleiterFromProjektAuswahl(bauphase.PrjNr, bauphase.Reparatur, persNr)
                        ' In this branch the phase is shown only when persNr, after the call
                        ' above, equals the chosen PersNr.
                        If persNr = bauleiterPersNr Then isShow = True
                    End If

                    Dim bc As New System.Windows.Media.BrushConverter()
                    Dim Hintergrund As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.DodgerBlue)

                    If isShow Then
                        Dim tooltipText As String = "Projekt: " & bauphase.PrjNr & ControlChars.NewLine &
                                               "Bauphase: " & bauphase.Bezeichnung & ControlChars.NewLine &
                                               "Zeitraum: " & bauphase.Beginn.ToString("dd.MM.")
                        ' A one-day phase (Ende equal to Beginn) shows a single date in the
                        ' tooltip.
                        If bauphase.Ende > bauphase.Beginn Then tooltipText &= " - " & bauphase.Ende.ToString("dd.MM.")

                        ' The count is inclusive, e.g. Beginn 03.03. and Ende 05.03. give DateDiff
                        ' 2 plus 1, so 3 days.
                        Dim dauer As Integer = DateDiff(DateInterval.Day, bauphase.Beginn, bauphase.Ende) + 1

                        _JahresübersichtItems.Add(New Item With {
                                    .Beschriftung = "",
                                    .DatumVon = bauphase.Beginn,
                                    .Dauer = TimeSpan.FromDays(dauer),
                                    .Gruppe = Nothing,
                                    .Hintergrund = Hintergrund,
                                    .Rahmen = IIf(bauphase.Reparatur, New SolidColorBrush(System.Windows.Media.Colors.Red), New SolidColorBrush(System.Windows.Media.Colors.Green)),
                                    .ToolTipText = tooltipText})
                    End If
                End If
            Next

            With radtliJahresübersicht
                ' PeriodStart and PeriodEnd must be set before CreateAnnotationsSource runs,
                ' because it reads its date range from them.
                .PeriodStart = datum
                .PeriodEnd = datumEnde
                ' One extra year on each side keeps the visible range wider than the data period.
                .VisiblePeriodStart = DateAdd(DateInterval.Year, -1, datum)
                .VisiblePeriodEnd = DateAdd(DateInterval.Year, 1, datumEnde)
                .ItemsSource = _JahresübersichtItems
                .AnnotationsSource = CreateAnnotationsSource()
            End With
            txbInfos.Text = "Zeitraum: " & datum.ToString("dd.MM.yy") & " - " & datumEnde.ToString("dd.MM.yy") & " (Bauleiter: " & IIf(String.IsNullOrEmpty(strBauleiter), "alle", strBauleiter) & ")"
        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try

    End Sub

    Private Function CreateAnnotationsSource() As List(Of Item)
        Try
            Dim result As New List(Of Item)
            Dim currentAnnotation As Item = Nothing

            ' Each day from PeriodStart to PeriodEnd inclusive is checked, and a window with
            ' PeriodEnd before PeriodStart gives an empty list.
            Dim currentDate As Date = radtliJahresübersicht.PeriodStart
            Dim endDate As Date = radtliJahresübersicht.PeriodEnd

            While currentDate <= endDate
                ' The match uses Date equality, so a Feiertag entry only matches when its time
                ' part equals that of currentDate.
                Dim res As CommonPlanBZP.DataObjects.DataObjectFeiertag = AppSettings.Feiertage.Find(Function(fc) fc.Datum = currentDate)
                If Not IsNothing(res) Then
                    currentAnnotation = New Item() With {
                        .DatumVon = currentDate,
                        .Dauer = New TimeSpan(If(Weekday(currentDate) = vbSaturday, 48, 24), 0, 0),
                        .ZIndex = 100
                            }
                    result.Add(currentAnnotation)

                    ' After a Saturday holiday the loop skips Sunday, which the 48-hour annotation
                    ' already covers.
                    currentDate = DateAdd(DateInterval.Day, If(Weekday(currentDate) = vbSaturday, 2, 1), currentDate)
                Else
                    ' With the default first day (Sunday), 7 is Saturday, and one 48-hour
                    ' annotation covers Saturday and Sunday. A holiday on a Saturday takes the
                    ' branch above, which gives it 48 hours as well.
                    If Weekday(currentDate) = vbSaturday Then
                        currentAnnotation = New Item() With {
                            .DatumVon = currentDate,
                            .Dauer = New TimeSpan(48, 0, 0),
                            .ZIndex = 100
                            }
                        result.Add(currentAnnotation)
                        currentDate = DateAdd(DateInterval.Day, 2, currentDate)
                    Else
                        ' A Sunday reached directly, e.g. when PeriodStart falls on a Sunday that
                        ' is not a holiday, gets no annotation.
                        currentDate = DateAdd(DateInterval.Day, 1, currentDate)
                    End If

                End If
            End While

            Return result

        Catch ex As Exception
            ' After the message, the function ends without a Return and so yields Nothing, which
            ' then becomes the AnnotationsSource.
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    Private Sub Event_radsldÜbersichtWochen_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles radsldÜbersichtWochen.ValueChanged
        Try
            'jahresübersicht neu erstellen
            If Not IsNothing(_JahresübersichtItems) Then
                Call SetDataJahresübersicht()
            End If
        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_btnRefresh_Click(sender As Object, e As RoutedEventArgs) Handles btnRefresh.Click
        Try
            Call SetDataJahresübersicht()
        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class

''' <summary>
''' Shared record for both timeline bars and annotations; annotations set only DatumVon, Dauer and
''' ZIndex.
''' </summary>
Public Class Item

    Public Property Beschriftung As String
    Public Property DatumVon As Date
    ''' <summary>
    ''' The timeline length is taken from Dauer, which runs from DatumVon, so an annotation of 48
    ''' hours spans two calendar days.
    ''' </summary>
    Public Property Dauer As TimeSpan
    Public Property Hintergrund As System.Windows.Media.Brush
    Public Property Rahmen As System.Windows.Media.Brush
    Public Property ToolTipText As String
    Public Property Gruppe As String
    Public Property ZIndex As Integer
End Class
