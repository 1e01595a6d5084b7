' A settings dialog that loads the working-time configuration, shows it for editing, checks it and
' saves it back. After rendering, InitControls copies the configuration into the controls: up to
' four break periods, daily hours for summer and winter, automatic-break and overtime options, and
' the summer period's start and end day. OK runs SetPausenStundenAsync, which validates the
' controls, writes them back into the same _Konfig object and saves it through SynchroData. If a
' license check succeeds and reports the app as licensed, it also sends the breaks and hours to a
' web server. Cancel closes without writing anything back.
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Common

Class Pausenzeiten

    ''' <summary>
    ''' The configuration record read in InitControls; SetPausenStundenAsync changes this same
    ''' instance and saves it.
    ''' </summary>
    Private _Konfig As VB.Data.Entities.TeltaLiaCloudArbeitszeitKonfig

#Region " Event_Pausenzeiten_ContentRendered(sender, e) "
    ''' <summary>
    ''' Filling the controls is delayed until the window has first rendered, so the wait cursor can
    ''' be seen during loading.
    ''' </summary>
    Private Sub Event_Pausenzeiten_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = System.Windows.Input.Cursors.Wait

            InitControls()

        Catch ex As Exception
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Setting Cursor to Nothing removes the window's own cursor, so the normal cursor
            ' comes back after success or an error.
            Me.Cursor = Nothing
        End Try
    End Sub
#End Region

#Region " InitControls() "
    ''' <summary>
    ''' The Lohnart list sets the overtime combo's items, so it is loaded before the saved number is
    ''' looked up.
    ''' </summary>
    Private Sub InitControls()

        Try
            Dim Msg As String = ""
            ' Msg is passed by reference but not read here.
            Me._Konfig = SynchroData.GetDataArbZeitKonfig(Msg)

            ' The Lohnart master list is cached in AppSettings and shared, so it is fetched only
            ' on the first call while it is still Nothing.
            If IsNothing(AppSettings.LohnartenStamm) Then
                AppSettings.LohnartenStamm = SynchroData.GetDataLohnarten(0)
            End If

            ' Überstunden Lohnart - Init
            Dim Lohnart_ÜStd As DataObjects.Lohnart = Nothing
            ' The saved overtime number is matched on Nummer. An empty number, or one not in the
            ' list, leaves Lohnart_ÜStd as Nothing and turns the overtime option off.
            If Not String.IsNullOrEmpty(Me._Konfig.UeberstundenLohnartNr) Then
                Lohnart_ÜStd = AppSettings.LohnartenStamm.Find(Function(fc) fc.Nummer = Me._Konfig.UeberstundenLohnartNr)
            End If
            Me.radcboLohnartÜStd.ItemsSource = AppSettings.LohnartenStamm
            ' Setting IsChecked raises Event_chkÜberstdAuto_Checked on a change. That handler also
            ' sets IsEnabled and, when checked, opens the combo's drop-down.
            If IsNothing(Lohnart_ÜStd) Then
                Me.chkÜberstdAuto.IsChecked = False
                Me.radcboLohnartÜStd.IsEnabled = False
            Else
                Me.chkÜberstdAuto.IsChecked = True
                Me.radcboLohnartÜStd.IsEnabled = True
                Me.radcboLohnartÜStd.SelectedItem = Lohnart_ÜStd
            End If

            ' Pausen
            Dim _ZeitPunkt, Tmp As Date
            ' Each break is stored as a start time string plus a length in minutes. A string that
            ' cannot be parsed leaves both pickers for that slot unchanged.
            If Date.TryParse(Me._Konfig.Pause_1, _ZeitPunkt) Then
                Me.raddtpPause1Start.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, _ZeitPunkt), DatePart(DateInterval.Minute, _ZeitPunkt), 0)
                ' The end is the start plus the length, and only hour and minute are kept. For
                ' example, 12:00 with 30 gives 12:30, and 23:45 with 30 passes midnight and shows
                ' 00:15.
                Tmp = DateAdd(DateInterval.Minute, Me._Konfig.Pause_1_Dauer, _ZeitPunkt)
                Me.raddtpPause1Ende.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, Tmp), DatePart(DateInterval.Minute, Tmp), 0)
            End If
            If Date.TryParse(Me._Konfig.Pause_2, _ZeitPunkt) Then
                Me.raddtpPause2Start.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, _ZeitPunkt), DatePart(DateInterval.Minute, _ZeitPunkt), 0)
                Tmp = DateAdd(DateInterval.Minute, Me._Konfig.Pause_2_Dauer, _ZeitPunkt)
                Me.raddtpPause2Ende.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, Tmp), DatePart(DateInterval.Minute, Tmp), 0)
            End If
            If Date.TryParse(Me._Konfig.Pause_3, _ZeitPunkt) Then
                Me.raddtpPause3Start.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, _ZeitPunkt), DatePart(DateInterval.Minute, _ZeitPunkt), 0)
                Tmp = DateAdd(DateInterval.Minute, Me._Konfig.Pause_3_Dauer, _ZeitPunkt)
                Me.raddtpPause3Ende.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, Tmp), DatePart(DateInterval.Minute, Tmp), 0)
            End If
            If Date.TryParse(Me._Konfig.Pause_4, _ZeitPunkt) Then
                Me.raddtpPause4Start.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, _ZeitPunkt), DatePart(DateInterval.Minute, _ZeitPunkt), 0)
                Tmp = DateAdd(DateInterval.Minute, Me._Konfig.Pause_4_Dauer, _ZeitPunkt)
                Me.raddtpPause4Ende.SelectedTime = New TimeSpan(DatePart(DateInterval.Hour, Tmp), DatePart(DateInterval.Minute, Tmp), 0)
            End If

            ' Summer and winter hours are kept per weekday from Monday to Saturday. Sunday has no
            ' field.
            Me.radnumMontagAZSommer.Value = Me._Konfig.ArbeitszeitSommerMo
            Me.radnumDienstagAZSommer.Value = Me._Konfig.ArbeitszeitSommerDi
            Me.radnumMittwochAZSommer.Value = Me._Konfig.ArbeitszeitSommerMi
            Me.radnumDonnerstagAZSommer.Value = Me._Konfig.ArbeitszeitSommerDo
            Me.radnumFreitagAZSommer.Value = Me._Konfig.ArbeitszeitSommerFr
            Me.radnumSamstagAZSommer.Value = Me._Konfig.ArbeitszeitSommerSa

            Me.radnumMontagAZWinter.Value = Me._Konfig.ArbeitszeitWinterMo
            Me.radnumDienstagAZWinter.Value = Me._Konfig.ArbeitszeitWinterDi
            Me.radnumMittwochAZWinter.Value = Me._Konfig.ArbeitszeitWinterMi
            Me.radnumDonnerstagAZWinter.Value = Me._Konfig.ArbeitszeitWinterDo
            Me.radnumFreitagAZWinter.Value = Me._Konfig.ArbeitszeitWinterFr
            Me.radnumSamstagAZWinter.Value = Me._Konfig.ArbeitszeitWinterSa

            Me.chkPausenAuto.IsChecked = Me._Konfig.PauseAuto

            Dim SelectedTagSozei, SelectedMonatSommerzeit As Integer
            ' Only the day and month of SommerStart are used. With no value the day and month are
            ' 0.
            SelectedTagSozei = If(Me._Konfig.SommerStart.HasValue, DatePart(DateInterval.Day, Me._Konfig.SommerStart.Value), 0)
            SelectedMonatSommerzeit = If(Me._Konfig.SommerStart.HasValue, DatePart(DateInterval.Month, Me._Konfig.SommerStart.Value), 0)
            ' The combos list days and months in order from 1, so the index is the number minus 1.
            ' For 15 April the indexes are 14 and 3; with no value both become -1, which means no
            ' selection.
            Me.radcboSommerzeitTagStart.SelectedIndex = SelectedTagSozei - 1
            Me.radcboSommerzeitMonatStart.SelectedIndex = SelectedMonatSommerzeit - 1

            SelectedTagSozei = If(Me._Konfig.SommerEnde.HasValue, DatePart(DateInterval.Day, Me._Konfig.SommerEnde.Value), 0)
            SelectedMonatSommerzeit = If(Me._Konfig.SommerEnde.HasValue, DatePart(DateInterval.Month, Me._Konfig.SommerEnde.Value), 0)
            Me.radcboSommerzeitTagEnde.SelectedIndex = SelectedTagSozei - 1
            Me.radcboSommerzeitMonatEnde.SelectedIndex = SelectedMonatSommerzeit - 1

        Catch ex As Exception
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region " Event_hypPausenLöschen_Click(sender, e) "
    ''' <summary>
    ''' Clears all eight break pickers and turns off automatic breaks. Nothing is saved until OK.
    ''' </summary>
    Private Sub Event_hypPausenLöschen_Click(sender As Object, e As RoutedEventArgs) Handles hypPausenLöschen.Click
        Try
            Me.raddtpPause1Start.SelectedValue = Nothing
            Me.raddtpPause1Ende.SelectedValue = Nothing
            Me.raddtpPause2Start.SelectedValue = Nothing
            Me.raddtpPause2Ende.SelectedValue = Nothing
            Me.raddtpPause3Start.SelectedValue = Nothing
            Me.raddtpPause3Ende.SelectedValue = Nothing
            Me.raddtpPause4Start.SelectedValue = Nothing
            Me.raddtpPause4Ende.SelectedValue = Nothing

            Me.chkPausenAuto.IsChecked = False
        Catch ex As Exception
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
#End Region

#Region " Event_radnumMontagAZ_LostFocus(sender, e) "
    ''' <summary>
    ''' One handler serves both Monday fields. The sender decides whether the summer or the winter
    ''' week is filled in.
    ''' </summary>
    Private Sub Event_radnumMontagAZ_LostFocus(sender As Object, e As RoutedEventArgs) Handles radnumMontagAZSommer.LostFocus, radnumMontagAZWinter.LostFocus
        Try
            ' Monday's value is copied to Tuesday to Friday only if Monday is above 0 and all four
            ' are still 0. For example, Monday 8 with the rest 0 gives 8 for each weekday.
            ' Saturday is never changed.
            If sender Is Me.radnumMontagAZSommer Then
                ' Sommer
                If Me.radnumMontagAZSommer.Value > 0 AndAlso Me.radnumDienstagAZSommer.Value = 0 AndAlso Me.radnumMittwochAZSommer.Value = 0 AndAlso Me.radnumDonnerstagAZSommer.Value = 0 AndAlso Me.radnumFreitagAZSommer.Value = 0 Then
                    ' Arbeitstage noch leer
                    Me.radnumDienstagAZSommer.Value = Me.radnumMontagAZSommer.Value
                    Me.radnumMittwochAZSommer.Value = Me.radnumMontagAZSommer.Value
                    Me.radnumDonnerstagAZSommer.Value = Me.radnumMontagAZSommer.Value
                    Me.radnumFreitagAZSommer.Value = Me.radnumMontagAZSommer.Value
                End If

            ElseIf sender Is Me.radnumMontagAZWinter Then
                ' Winter
                If Me.radnumMontagAZWinter.Value > 0 AndAlso Me.radnumDienstagAZWinter.Value = 0 AndAlso Me.radnumMittwochAZWinter.Value = 0 AndAlso Me.radnumDonnerstagAZWinter.Value = 0 AndAlso Me.radnumFreitagAZWinter.Value = 0 Then
                    ' Arbeitstage noch leer
                    Me.radnumDienstagAZWinter.Value = Me.radnumMontagAZWinter.Value
                    Me.radnumMittwochAZWinter.Value = Me.radnumMontagAZWinter.Value
                    Me.radnumDonnerstagAZWinter.Value = Me.radnumMontagAZWinter.Value
                    Me.radnumFreitagAZWinter.Value = Me.radnumMontagAZWinter.Value
                End If
            End If
        Catch ex As Exception
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region " Event_chkÜberstdAuto_Checked(sender, e) "
    ''' <summary>
    ''' Runs on both Checked and Unchecked, so the combo's enabled state always matches the
    ''' checkbox.
    ''' </summary>
    Private Sub Event_chkÜberstdAuto_Checked(sender As Object, e As RoutedEventArgs) Handles chkÜberstdAuto.Checked, chkÜberstdAuto.Unchecked
        Try
            ' Guards against the event being raised while the combo does not exist yet, for
            ' example while the window's controls are still being built.
            If Not IsNothing(Me.radcboLohnartÜStd) Then
                ' Nullable.Equals treats an unset (Nothing) IsChecked as False.
                Me.radcboLohnartÜStd.IsEnabled = Nullable.Equals(Me.chkÜberstdAuto.IsChecked, True)
                ' Opening the drop-down asks the user to pick the overtime Lohnart at once.
                If Me.chkÜberstdAuto.IsChecked Then
                    Me.radcboLohnartÜStd.IsDropDownOpen = True
                End If
            End If
        Catch ex As Exception
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region " Event_radbtnOKCancel_Click(sender, e) "
    ''' <summary>
    ''' OK and Cancel share this handler. Only OK saves.
    ''' </summary>
    Private Async Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is Me.radbtnOK Then
                ' If validation or saving fails, the method returns and the window stays open, so
                ' the user can correct the input.
                If Not Await Me.SetPausenStundenAsync Then Exit Sub
            End If

            Me.Close()
        Catch ex As Exception
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region " Private Async Function SetPausenStundenAsync() As Task(Of Boolean) "
    ''' <summary>
    ''' Returns True only after validation, the save and the license check all succeed. Every
    ''' failure shows a message and returns False. _Konfig may already be changed when a later step
    ''' fails.
    ''' </summary>
    Private Async Function SetPausenStundenAsync() As Task(Of Boolean)

        Try
            ' _LastEnde holds the end of the last break that was filled in. It is used to check
            ' that breaks do not overlap.
            Dim _Start, _Ende, _LastEnde As Nullable(Of Date)
            Dim _ListPausen, _ListPausenEnde As New List(Of Date)

            ' Checks the four slots in order. Empty slots are skipped, so the breaks that are
            ' filled in move up: if slots 1 and 3 are set, they are saved as Pause_1 and Pause_2.
            For iPause As Integer = 1 To 4
                ' VonBis
                Select Case iPause
                    Case 1
                        _Start = Me.raddtpPause1Start.SelectedValue
                        _Ende = Me.raddtpPause1Ende.SelectedValue
                    Case 2
                        _Start = Me.raddtpPause2Start.SelectedValue
                        _Ende = Me.raddtpPause2Ende.SelectedValue
                    Case 3
                        _Start = Me.raddtpPause3Start.SelectedValue
                        _Ende = Me.raddtpPause3Ende.SelectedValue
                    Case 4
                        _Start = Me.raddtpPause4Start.SelectedValue
                        _Ende = Me.raddtpPause4Ende.SelectedValue
                End Select
                ' A slot counts only if its start is set. An end with no start is ignored.
                If Not IsNothing(_Start) Then
                    If Not IsNothing(_Ende) Then
                        ' ERROR ungültige Zeitabfolge
                        If _Start >= _Ende Then
                            ' Rejects a break whose start is at or after its end, for example
                            ' start 12:30 with end 12:00.
                            MessageBox.Show("ungültige Zeitspanne in der " & iPause.ToString & ".Pause.", "Prüfe Pausenzeiten...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return False
                        End If
                    Else
                        ' ERROR Pause beendet nicht
                        MessageBox.Show("Bitte definieren Sie das Ende der " & iPause.ToString & ".Pause.", "Prüfe Pausenzeiten...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        Return False
                    End If
                    ' Vorher gesichert die Pause
                    _ListPausen.Add(_Start.Value)
                    ' The start and end lists stay in step by index, and the save step below
                    ' relies on this pairing.
                    _ListPausenEnde.Add(_Ende.Value)

                    ' The first break has no earlier break to compare with. Each later one must
                    ' start at or after the previous end: 12:00–12:30 followed by 12:15 is
                    ' rejected, but 12:30 is accepted.
                    If _ListPausen.Count > 1 Then
                        If _Start < _LastEnde Then
                            ' ERROR Ende Pause eins liegt vor dem Start Pause zwei
                            MessageBox.Show("Beginn der " & iPause.ToString & ".Pause liegt vor dem Ende der " & (iPause - 1).ToString & ".Pause.", "Prüfe Pausenzeiten...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return False
                        End If
                    End If
                    ' Breaks that touch are allowed, because only a start before _LastEnde fails.
                    _LastEnde = _Ende
                End If
            Next

            ' The start is saved as an "HH:mm" string and the length as whole minutes. For
            ' example, 12:00–12:45 gives "12:00" and 45. A slot with no break gets Nothing and 0.
            If _ListPausen.Count > 0 Then
                Me._Konfig.Pause_1 = _ListPausen.Item(0).ToString("HH:mm")
                Me._Konfig.Pause_1_Dauer = DateDiff(DateInterval.Minute, _ListPausen.Item(0), _ListPausenEnde.Item(0))
            Else
                Me._Konfig.Pause_1 = Nothing
                Me._Konfig.Pause_1_Dauer = 0
            End If
            If _ListPausen.Count > 1 Then
                Me._Konfig.Pause_2 = _ListPausen.Item(1).ToString("HH:mm")
                Me._Konfig.Pause_2_Dauer = DateDiff(DateInterval.Minute, _ListPausen.Item(1), _ListPausenEnde.Item(1))
            Else
                Me._Konfig.Pause_2 = Nothing
                Me._Konfig.Pause_2_Dauer = 0
            End If
            If _ListPausen.Count > 2 Then
                Me._Konfig.Pause_3 = _ListPausen.Item(2).ToString("HH:mm")
                Me._Konfig.Pause_3_Dauer = DateDiff(DateInterval.Minute, _ListPausen.Item(2), _ListPausenEnde.Item(2))
            Else
                Me._Konfig.Pause_3 = Nothing
                Me._Konfig.Pause_3_Dauer = 0
            End If
            If _ListPausen.Count > 3 Then
                Me._Konfig.Pause_4 = _ListPausen.Item(3).ToString("HH:mm")
                Me._Konfig.Pause_4_Dauer = DateDiff(DateInterval.Minute, _ListPausen.Item(3), _ListPausenEnde.Item(3))
            Else
                Me._Konfig.Pause_4 = Nothing
                Me._Konfig.Pause_4_Dauer = 0
            End If

            ' Überstunden -> LohnartNummer
            If Me.chkÜberstdAuto.IsChecked Then
                ' Automatic overtime needs a Lohnart. Without one the save stops and the window
                ' stays open.
                If IsNothing(Me.radcboLohnartÜStd.SelectedItem) Then
                    MessageBox.Show("Bitte definieren Sie eine Lohnart für die automatische Überstundenberechnung.", "Prüfe Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    Return False
                End If

                ' Only the Lohnart's Nummer is stored, and InitControls looks it up again by that
                ' number.
                Me._Konfig.UeberstundenLohnartNr = CType(Me.radcboLohnartÜStd.SelectedItem, DataObjects.Lohnart).Nummer
            Else
                ' With the option off, the number is cleared only when a Lohnart is still selected
                ' in the combo.
                If Not IsNothing(Me.radcboLohnartÜStd.SelectedItem) Then
                    Me._Konfig.UeberstundenLohnartNr = ""
                End If
            End If

            ' An unset checkbox state is saved as False.
            Me._Konfig.PauseAuto = Nullable.Equals(Me.chkPausenAuto.IsChecked, True)

            Me._Konfig.ArbeitszeitSommerMo = Me.radnumMontagAZSommer.Value
            Me._Konfig.ArbeitszeitSommerDi = Me.radnumDienstagAZSommer.Value
            Me._Konfig.ArbeitszeitSommerMi = Me.radnumMittwochAZSommer.Value
            Me._Konfig.ArbeitszeitSommerDo = Me.radnumDonnerstagAZSommer.Value
            Me._Konfig.ArbeitszeitSommerFr = Me.radnumFreitagAZSommer.Value
            Me._Konfig.ArbeitszeitSommerSa = Me.radnumSamstagAZSommer.Value

            Me._Konfig.ArbeitszeitWinterMo = Me.radnumMontagAZWinter.Value
            Me._Konfig.ArbeitszeitWinterDi = Me.radnumDienstagAZWinter.Value
            Me._Konfig.ArbeitszeitWinterMi = Me.radnumMittwochAZWinter.Value
            Me._Konfig.ArbeitszeitWinterDo = Me.radnumDonnerstagAZWinter.Value
            Me._Konfig.ArbeitszeitWinterFr = Me.radnumFreitagAZWinter.Value
            Me._Konfig.ArbeitszeitWinterSa = Me.radnumSamstagAZWinter.Value

            ' The day and month are read from each selected item's Tag, not from its index.
            Dim voSelectedItem_DayStart As Integer = CInt(CType(Me.radcboSommerzeitTagStart.SelectedItem, RadComboBoxItem).Tag)
            Dim voSelectedItem_MonthStart As Integer = CInt(CType(Me.radcboSommerzeitMonatStart.SelectedItem, RadComboBoxItem).Tag)
            ' Only day and month matter, so the year is fixed at 2000. Because 2000 is a leap
            ' year, 29 February can still be stored.
            Me._Konfig.SommerStart = New Date(2000, voSelectedItem_MonthStart, voSelectedItem_DayStart)
            Dim voSelectedItem_DayEnd As Integer = CInt(CType(Me.radcboSommerzeitTagEnde.SelectedItem, RadComboBoxItem).Tag)
            Dim voSelectedItem_MonthEnde As Integer = CInt(CType(Me.radcboSommerzeitMonatEnde.SelectedItem, RadComboBoxItem).Tag)
            Me._Konfig.SommerEnde = New Date(2000, voSelectedItem_MonthEnde, voSelectedItem_DayEnd)

            Dim Msg As String = ""
            ' Msg is filled by reference. Only a message that starts with "Fehler" stops the save;
            ' any other text is ignored.
            SynchroData.UpdateOrInsertArbZeitKonfig(Me._Konfig, Msg, Nothing, 0)
            If Not String.IsNullOrEmpty(Msg) Then
                If Msg.StartsWith("Fehler") Then
                    MessageBox.Show("Fehler beim Speichern der Konfigurations-Einstellungen" & vbNewLine & vbNewLine & Msg)
                    Return False
                End If
            End If

            ' The license check runs after the configuration is saved. Its outcome decides only
            ' whether the data is also sent to the web server.
            Dim result As Calvario.AppLicenseCheck.Contract.AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(Calvario.AppLicenseCheck.Contract.AppLicenseCheckMode.SilentErrors, New List(Of String) From {"Z", "T", "A"})
            Dim EnabledZT_Old As Boolean = result.Licensed
            ' A check that does not succeed returns False even though the save above has already
            ' happened, so the window stays open.
            If Not result.Success Then
                MessageBox.Show("Fehler beim Prüfen der alten ZeitApp-Lizenzen" & vbNewLine & vbNewLine & result.Message)
                Return False
            End If

            ' The lists of breaks that were filled in are sent, not the compacted Pause_ fields.
            ' Both hold the same times, so the web server gets the breaks in the same order.
            If EnabledZT_Old Then
                ' Konfiguration nach aussen zu PS synchronisieren
                SynchroData.SetDataSynchronisierungPausenzeitenWebServer(_ListPausen, _ListPausenEnde, Me._Konfig.PauseAuto, Me._Konfig.ArbeitszeitSommerMo, Me._Konfig.ArbeitszeitSommerDi, Me._Konfig.ArbeitszeitSommerMi, _
                                 Me._Konfig.ArbeitszeitSommerDo, Me._Konfig.ArbeitszeitSommerFr, Me._Konfig.ArbeitszeitSommerSa, Me._Konfig.ArbeitszeitWinterMo, Me._Konfig.ArbeitszeitWinterDi, Me._Konfig.ArbeitszeitWinterMi, _
                                 Me._Konfig.ArbeitszeitWinterDo, Me._Konfig.ArbeitszeitWinterFr, Me._Konfig.ArbeitszeitWinterSa, Me._Konfig.SommerStart.Value, Me._Konfig.SommerEnde.Value)
            End If

            ' Signals the OK handler to close the window.
            Return True

        Catch ex As Exception
            ' Any exception, including one from reading the date combos or from the sync call, is
            ' shown to the user and counts as a failed save.
            VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function
#End Region

End Class
