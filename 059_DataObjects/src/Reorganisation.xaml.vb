' A dialog checks the bookings in a chosen date range for missing assignments and lets the user
' run correction statements on the entries it flags. StartCheck reads both date pickers and runs
' one or both check routines. Each routine fills a list of CheckBoxes, which are added to the
' protocol list under a grey header label. Each CheckBox carries SQL text in its Tag. The
' correction button gathers the statements from the ticked boxes, passes them to a batch worker
' and sets RefreshData once at least one statement succeeds, so the caller can reload its data.
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports CommonPlanBZP.Classes
Imports Common.VB.Dialogs

''' <summary>
''' Abgleich von Dateninkonsistenzen in BZPs
''' </summary>
Class Reorganisation

#Region "Declarations"

    ''' <summary>
    ''' Only the correction handler sets this, and only to True when at least one statement
    ''' succeeded. Nothing shown here resets it to False.
    ''' </summary>
    Private _RefreshData As Boolean

    ''' <summary>
    ''' gibt zurück, ob die Daten aktualisiert wurden
    ''' </summary>
    Public Property RefreshData() As Boolean
        Get
            Return _RefreshData
        End Get
        Set(ByVal value As Boolean)
            _RefreshData = value
        End Set
    End Property

#End Region

#Region "Initialisierung"

    ''' <summary>
    ''' Initialisation waits for ContentRendered, so the pickers and labels already exist when their
    ''' values are set.
    ''' </summary>
    Private Sub Event_Reorganisation_ContentRendered(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered

        Try
            InitControls()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub InitControls()

        Try

            ' The default range runs from three months before today to today. The Von calendar
            ' cannot show anything earlier than twelve months back.
            DirectCast(raddtpVon, Telerik.Windows.Controls.RadDateTimePicker).SelectedDate = DateAdd(DateInterval.Month, -3, Date.Today)
            DirectCast(raddtpVon, Telerik.Windows.Controls.RadDateTimePicker).DisplayDateStart = DateAdd(DateInterval.Month, -12, Date.Today)
            DirectCast(raddtpBis, Telerik.Windows.Controls.RadDateTimePicker).SelectedDate = Date.Today
            lblNachkalkulationResult.Visibility = Windows.Visibility.Collapsed
            ' Both result labels stay hidden until a check has run, and the correction button
            ' starts disabled until a check finds something to correct.
            lblWinPlanerResult.Visibility = Windows.Visibility.Collapsed

            'Button
            radbtnKorrektur.IsEnabled = False

        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

#Region "Aktionen"

    Private Sub Event_radbtnStart_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            Call StartCheck()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub StartCheck()

        Try

            ' SelectedDate is nullable. If either picker is empty, the comparison below yields
            ' Nothing and the If does not fire. The later .Value call then raises an exception,
            ' which the Catch block reports.
            Dim dtVon As Nullable(Of DateTime) = CType(raddtpVon, Telerik.Windows.Controls.RadDateTimePicker).SelectedDate
            Dim dtBis As Nullable(Of DateTime) = CType(raddtpBis, Telerik.Windows.Controls.RadDateTimePicker).SelectedDate

            If dtVon > dtBis Then
                MessageBox.Show("ungültiger Beobachtungszeitraum!", "prüfe Auswahlkriterien...", MessageBoxButton.OK, MessageBoxImage.Information)
                raddtpVon.Focus()
                Exit Sub
            End If

            ' IsChecked is Nullable(Of Boolean). The first test is true for False or Nothing, but
            ' the second only for False. With both boxes unticked the message appears and no check
            ' runs.
            If chkNachkalkulation.IsChecked <> True AndAlso chkWinPlaner.IsChecked = False Then
                MessageBox.Show("Sie haben keine Prüfungen ausgewählt!", "prüfe Auswahlkriterien...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Clearing first keeps entries from an earlier run from mixing with the new results.
            radlstProtokoll.Items.Clear()

            'Nachkalkulationsvergleich durchführen
            'Feststellen, ob es Buchungen gibt, ohne zugeordnete ElementKosten

            lblNachkalkulationResult.Visibility = Windows.Visibility.Collapsed
            ' When IsChecked is Nothing, the If treats it as False and skips this check.
            If chkNachkalkulation.IsChecked Then
                Dim ErrMsg As New List(Of String)
                Dim AnzBuch As New List(Of CheckBox)
                ' The routine fills AnzBuch with one CheckBox per booking that has no matching
                ' assignment. Only AnzBuch is read afterwards.
                Call PlanBZPData.CheckNachkalkulationProjektdaten(dtVon.Value, dtBis.Value, ErrMsg, AnzBuch, Nothing, False)

                If AnzBuch.Count > 0 Then
                    With radlstProtokoll.Items
                        .Add(New Telerik.Windows.Controls.Label With {.Content = "für diese " & AnzBuch.Count.ToString & " Buchungen aus den Lohnwerten liegen keine Zuordnungen im Planer vor: ", .Foreground = New SolidColorBrush(Colors.White), .Background = New SolidColorBrush(Colors.Gray)})
                        ' Entries are added in reverse order. With three entries, indices 2, 1 and
                        ' 0 are added, so the last one found appears directly under the header.
                        For i As Integer = AnzBuch.Count - 1 To 0 Step -1
                            radlstProtokoll.Items.Add(AnzBuch(i))
                        Next i

                        With lblNachkalkulationResult
                            .Visibility = Windows.Visibility.Visible
                            ' Singular text for exactly one hit, otherwise the count is shown, for
                            ' example "4 Buchungen gefunden!". Red marks hits and green marks a
                            ' clean result.
                            If AnzBuch.Count = 1 Then
                                .Content = "eine Buchung gefunden!"
                            Else
                                .Content = AnzBuch.Count.ToString & " Buchungen gefunden!"
                            End If
                            .Foreground = New SolidColorBrush(Colors.Red)
                        End With
                    End With

                Else
                    'keine Buchungen gefunden
                    With lblNachkalkulationResult
                        .Visibility = Windows.Visibility.Visible
                        .Content = "keine Unregelmäßigkeiten."
                        .Foreground = New SolidColorBrush(Colors.Green)
                    End With
                End If

            End If

            'Winplaner / WBZP Prüfung
            'Feststellen, welche Projektdaten im Winplaner fehlerhaft sind
            lblWinPlanerResult.Visibility = Windows.Visibility.Collapsed
            If chkWinPlaner.IsChecked Then
                Dim AnzBuch As New List(Of CheckBox)
                ' The second check follows the same pattern with its own list, header and result
                ' label.
                Call PlanData.ProjektData.CheckProjektdatenBZP(dtVon.Value, dtBis.Value, AnzBuch)

                If AnzBuch.Count > 0 Then
                    With radlstProtokoll.Items
                        .Add(New Telerik.Windows.Controls.Label With {.Content = "für diese " & AnzBuch.Count.ToString & " Buchung(en) aus dem WinPlaner liegen keine Zuordnungen im WinBZP vor: ", .Foreground = New SolidColorBrush(Colors.White), .Background = New SolidColorBrush(Colors.Gray)})
                        For i As Integer = AnzBuch.Count - 1 To 0 Step -1
                            radlstProtokoll.Items.Add(AnzBuch(i))
                        Next i

                        With lblWinPlanerResult
                            .Visibility = Windows.Visibility.Visible
                            If AnzBuch.Count = 1 Then
                                .Content = "eine Buchung gefunden!"
                            Else
                                .Content = AnzBuch.Count.ToString & " Buchungen gefunden!"
                            End If
                            .Foreground = New SolidColorBrush(Colors.Red)
                        End With
                    End With

                Else
                    'keine Buchungen gefunden
                    With lblWinPlanerResult
                        .Visibility = Windows.Visibility.Visible
                        .Content = "keine Unregelmäßigkeiten."
                        .Foreground = New SolidColorBrush(Colors.Green)
                    End With
                End If

            End If

            ' A header is only added together with at least one CheckBox, so a non-empty list
            ' always contains something to correct.
            If radlstProtokoll.Items.Count > 0 Then
                'Button freischalten
                radbtnKorrektur.IsEnabled = True
            Else
                'keinerlei Unregelmäßigkeiten
                radbtnKorrektur.IsEnabled = False
            End If


        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Alle ausgewählten Datensätze bereit zur Korrektur markieren
    ''' </summary>
    Private Sub Event_chkMarkierung_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' Every CheckBox in the protocol takes the state of the master box, including Nothing.
        ' Header labels are skipped by the type test.
        Try
            'jedes Item markieren
            For Each kst As Object In radlstProtokoll.Items
                If TypeOf (kst) Is CheckBox Then
                    DirectCast(kst, CheckBox).IsChecked = chkMarkierung.IsChecked
                End If
            Next kst
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Changing either date empties the protocol list. A correction click after that finds no
    ''' CheckBoxes and collects no statements.
    ''' </summary>
    Private Sub Event_raddtpVonBis_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles raddtpVon.SelectionChanged,
        raddtpBis.SelectionChanged
        Try
            radlstProtokoll.Items.Clear()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Korrektur der markierten Datenbestände
    ''' </summary>
    Private Sub Event_radbtnKorrektur_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' Statements are collected from all ticked entries and sent to the batch worker together.
        Dim tmpCommands As New List(Of String)
        ' Only fragments containing one of these keywords are passed on.
        Dim strCommands() As String = {"UPDATE", "INSERT", "DELETE"}

        Try
            Me.Cursor = Cursors.Wait
            For Each kst As Object In radlstProtokoll.Items
                If TypeOf (kst) Is CheckBox Then
                    If DirectCast(kst, CheckBox).IsChecked = True Then
                        ' The Tag may hold several statements joined by "|".
                        Dim tmpSqlString As String = DirectCast(kst, CheckBox).Tag

                        If Not String.IsNullOrEmpty(tmpSqlString) Then
                            'Tag enthält den Inhalt
                            'here we'll assume that each sql-statement is seperated by |
                            Dim tmpCmds() As String = tmpSqlString.Split("|")
                            For Each tmpCmd As String In tmpCmds
                                ' The keyword test is a case-insensitive substring match, so a
                                ' keyword anywhere in a fragment qualifies. For "UPDATE a SET
                                ' b=1|SELECT 1", only the first fragment is kept.
                                If strCommands.Any(Function(b) tmpCmd.ToUpper.Contains(b.ToUpper)) Then tmpCommands.Add(tmpCmd)
                            Next tmpCmd
                        End If
                    End If
                End If
            Next kst

            'jetzt ausführen
            If tmpCommands.Count > 0 Then
                ' Only the number of successful commands is used. Failed commands do not change
                ' the message or RefreshData.
                Dim anzKorrekturen As Integer = SQLCommandBatchWorker.ExecuteSQLCommands(tmpCommands).SuccessfulSQLCommands.Count
                ' With zero successes RefreshData keeps its previous value. One or more successes
                ' set it to True.
                Select Case anzKorrekturen
                    Case 0
                        MessageBox.Show("es wurden keine Korrekturen vorgenommen.", "Datenabgleich...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Case 1
                        MessageBox.Show("es wurden eine Korrektur vorgenommen.", "Datenabgleich...", MessageBoxButton.OK, MessageBoxImage.Information)
                        _RefreshData = True
                    Case Else
                        MessageBox.Show("es wurden " & anzKorrekturen.ToString & " Korrekturen vorgenommen.", "Datenabgleich...", MessageBoxButton.OK, MessageBoxImage.Information)
                        _RefreshData = True
                End Select
            End If

            ' The protocol is emptied after every correction attempt, so the check must be run
            ' again to see the remaining entries.
            radlstProtokoll.Items.Clear()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' The Finally block restores the default cursor even when the batch or the message
            ' boxes throw.
            Me.Cursor = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Closing the window leaves RefreshData available to the code that opened the dialog.
    ''' </summary>
    Private Sub Event_radbtnSchliessen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            Me.Close()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

End Class
