' A window that edits two Sommer and two Winter settings strings: per-weekday AZ numbers and
' Lohnart numbers for Monday to Saturday, plus a summer date range and a flag from the
' chkVorBelegungKein checkbox, all held in My.Settings. After rendering, InitControls binds every
' Lohnart combo box to AppSettings.Lohnarten, and only then does GetDataVorbelegung fill the
' controls from the settings. Each settings string is seven pipe-separated fields, and the seventh
' field is never read. Leaving an AZ field keeps its combo box of the same day and season
' consistent with it. Either button saves the settings and closes the window, but only OK first
' writes the edited values back.
Imports Common.VB.Dialogs
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Telerik.Windows.Controls

Public Class Vorbelegung
    ''' <summary>
    ''' InitControls must run first: the Lohnart lookups in GetDataVorbelegung cast each combo box's
    ''' ItemsSource, and that source is only set in InitControls.
    ''' </summary>
    Private Sub Event_Vorbelegung_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        InitControls()
        GetDataVorbelegung()

        ' Setting values from code does not raise LostFocus, so the AZ-to-Lohnart pairing first
        ' runs when the user leaves this field.
        Me.radnumSamstagAZSommer.Focus()
    End Sub


    ''' <summary>
    ''' Parses each stored string into seven fields. Index 0 to 5 map to Monday to Saturday, and
    ''' index 6 is ignored. Fields that parse go into the numeric boxes, and Lohnart numbers are
    ''' matched against the bound collection. An exception stops filling at that point and shows the
    ''' error, so later controls keep their defaults.
    ''' </summary>
    Private Sub GetDataVorbelegung()
        Try
            Dim ArrSommer_AZ As String()
            Dim ArrWinter_AZ As String()
            Dim ArrSommer_LA As String()
            Dim ArrWinter_LA As String()

            ' For example, "8,00|8,00|8,00|8,00|6,50|0,00|0" gives seven elements with upper bound
            ' 6.
            ArrSommer_AZ = My.Settings.Sommer_AZ.Split("|")
            ArrWinter_AZ = My.Settings.Winter_AZ.Split("|")
            ArrSommer_LA = My.Settings.Sommer_LA.Split("|")
            ArrWinter_LA = My.Settings.Winter_LA.Split("|")

            ' Any stored value other than 0 or 1 leaves the checkbox as InitControls set it.
            Select Case My.Settings.VorbelegungAktuell
                Case 1
                    chkVorBelegungKein.IsChecked = True
                Case 0
                    chkVorBelegungKein.IsChecked = False
            End Select

            ' A string without exactly seven fields, such as an empty one, is replaced in memory
            ' by seven zeros. It is only persisted if a later Save runs, and Save runs for both
            ' buttons.
            If ArrSommer_AZ.GetUpperBound(0) <> 6 Then
                My.Settings.Sommer_AZ = "0|0|0|0|0|0|0"
                ArrSommer_AZ = My.Settings.Sommer_AZ.Split("|")
            End If
            If ArrWinter_AZ.GetUpperBound(0) <> 6 Then
                My.Settings.Winter_AZ = "0|0|0|0|0|0|0"
                ArrWinter_AZ = My.Settings.Winter_AZ.Split("|")
            End If
            If ArrSommer_LA.GetUpperBound(0) <> 6 Then
                My.Settings.Sommer_LA = "0|0|0|0|0|0|0"
                ArrSommer_LA = My.Settings.Sommer_LA.Split("|")
            End If
            If ArrWinter_LA.GetUpperBound(0) <> 6 Then
                My.Settings.Winter_LA = "0|0|0|0|0|0|0"
                ArrWinter_LA = My.Settings.Winter_LA.Split("|")
            End If

            ' TryParse uses the current culture, matching the culture-dependent ToString("0.00")
            ' used when saving. A field that does not parse leaves that box at its current value.
            Dim sng As Single = 0
            If Single.TryParse(ArrSommer_AZ(0), sng) = True Then
                Me.radnumMontagAZSommer.Value = sng
            End If

            If Single.TryParse(ArrSommer_AZ(1), sng) = True Then
                Me.radnumDienstagAZSommer.Value = sng
            End If

            If Single.TryParse(ArrSommer_AZ(2), sng) = True Then
                Me.radnumMittwochAZSommer.Value = sng
            End If

            If Single.TryParse(ArrSommer_AZ(3), sng) = True Then
                Me.radnumDonnerstagAZSommer.Value = sng
            End If

            If Single.TryParse(ArrSommer_AZ(4), sng) = True Then
                Me.radnumFreitagAZSommer.Value = sng
            End If

            If Single.TryParse(ArrSommer_AZ(5), sng) = True Then
                Me.radnumSamstagAZSommer.Value = sng
            End If


            ' Winter AZ fields fill the Winter boxes by the same index rule as Summer.
            If Single.TryParse(ArrWinter_AZ(0), sng) = True Then
                Me.radnumMontagAZWinter.Value = sng
            End If
            If Single.TryParse(ArrWinter_AZ(1), sng) = True Then
                Me.radnumDienstagAZWinter.Value = sng
            End If
            If Single.TryParse(ArrWinter_AZ(2), sng) = True Then
                Me.radnumMittwochAZWinter.Value = sng
            End If
            If Single.TryParse(ArrWinter_AZ(3), sng) = True Then
                Me.radnumDonnerstagAZWinter.Value = sng
            End If
            If Single.TryParse(ArrWinter_AZ(4), sng) = True Then
                Me.radnumFreitagAZWinter.Value = sng
            End If
            If Single.TryParse(ArrWinter_AZ(5), sng) = True Then
                Me.radnumSamstagAZWinter.Value = sng
            End If


            'Sommer
            Dim strLANummer As String = String.Empty

            Dim data As DataObjects.DataObjectLohnart
            ' Finds the first Lohnart whose Nummer equals the stored field. If none matches,
            ' FirstOrDefault yields Nothing and the selection is left unchanged. The stored "0"
            ' for an empty choice selects something only if an item actually carries that number.
            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboMontagLASommer.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrSommer_LA(0)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboMontagLASommer.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboDienstagLASommer.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrSommer_LA(1)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboDienstagLASommer.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboMittwochLASommer.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrSommer_LA(2)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboMittwochLASommer.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboDonnerstagLASommer.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrSommer_LA(3)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboDonnerstagLASommer.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboFreitagLASommer.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrSommer_LA(4)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboFreitagLASommer.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboSamstagLASommer.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrSommer_LA(5)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboSamstagLASommer.SelectedItem = data
            End If

            ' The Winter Lohnart lookups follow the same pattern with the Winter string and combo
            ' boxes.
            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboMontagLAWinter.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrWinter_LA(0)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboMontagLAWinter.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboDienstagLAWinter.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrWinter_LA(1)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboDienstagLAWinter.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboMittwochLAWinter.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrWinter_LA(2)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboMittwochLAWinter.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboDonnerstagLAWinter.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrWinter_LA(3)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboDonnerstagLAWinter.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboFreitagLAWinter.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrWinter_LA(4)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboFreitagLAWinter.SelectedItem = data
            End If

            data = (From fc As DataObjects.DataObjectLohnart In DirectCast(Me.radcboSamstagLAWinter.ItemsSource, ObservableCollection(Of DataObjects.DataObjectLohnart)) Where fc.Nummer = ArrWinter_LA(5)).FirstOrDefault()
            If IsNothing(data) = False Then
                Me.radcboSamstagLAWinter.SelectedItem = data
            End If

        Catch ex As Exception
            ' Errors are shown but not rethrown, so the window stays open with whatever was filled
            ' in so far.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' All twelve combo boxes share one collection instance, AppSettings.Lohnarten. It must be an
    ''' ObservableCollection(Of DataObjectLohnart), or the casts in GetDataVorbelegung throw.
    ''' </summary>
    Private Sub InitControls()
        Try
            Me.radcboMontagLASommer.ItemsSource = AppSettings.Lohnarten
            Me.radcboDienstagLASommer.ItemsSource = AppSettings.Lohnarten
            Me.radcboMittwochLASommer.ItemsSource = AppSettings.Lohnarten
            Me.radcboDonnerstagLASommer.ItemsSource = AppSettings.Lohnarten
            Me.radcboFreitagLASommer.ItemsSource = AppSettings.Lohnarten
            Me.radcboSamstagLASommer.ItemsSource = AppSettings.Lohnarten

            Me.radcboMontagLAWinter.ItemsSource = AppSettings.Lohnarten
            Me.radcboDienstagLAWinter.ItemsSource = AppSettings.Lohnarten
            Me.radcboMittwochLAWinter.ItemsSource = AppSettings.Lohnarten
            Me.radcboDonnerstagLAWinter.ItemsSource = AppSettings.Lohnarten
            Me.radcboFreitagLAWinter.ItemsSource = AppSettings.Lohnarten
            Me.radcboSamstagLAWinter.ItemsSource = AppSettings.Lohnarten


            Me.radnumMontagAZSommer.IsEnabled = False
            Me.radnumMontagAZWinter.IsReadOnly = False

            Dim blnEnable As Boolean = True
            blnEnable = True

            Me.radnumMontagAZSommer.IsEnabled = blnEnable
            Me.radnumDienstagAZSommer.IsEnabled = blnEnable
            Me.radnumMittwochAZSommer.IsEnabled = blnEnable
            Me.radnumDonnerstagAZSommer.IsEnabled = blnEnable
            Me.radnumFreitagAZSommer.IsEnabled = blnEnable
            Me.radnumSamstagAZSommer.IsEnabled = blnEnable

            Me.radnumMontagAZWinter.IsEnabled = blnEnable
            Me.radnumDienstagAZWinter.IsEnabled = blnEnable
            Me.radnumMittwochAZWinter.IsEnabled = blnEnable
            Me.radnumDonnerstagAZWinter.IsEnabled = blnEnable
            Me.radnumFreitagAZWinter.IsEnabled = blnEnable
            Me.radnumSamstagAZWinter.IsEnabled = blnEnable

            ' The stpZeitAppInstalliert panel is shown only when EvdaVelInterface reports
            ' ZeitAppRegistriert, and it is collapsed otherwise.
            Me.stpZeitAppInstalliert.Visibility = If(EvdaVelInterface.Instance.ZeitAppRegistriert, Visibility.Visible, Visibility.Collapsed)
            If My.Settings.VorbelegungAktuell = 1 Then
                Me.chkVorBelegungKein.IsChecked = True
            ElseIf My.Settings.VorbelegungAktuell = 0 Then
                Me.chkVorBelegungKein.IsChecked = False
            End If

            ' Only the day and month of the stored date are kept, and the year is always the
            ' current one. For example, a stored 15.04.2020 shows as 15 April of this year. A
            ' stored 29 February shows as 28 February in a non-leap year.
            Me.raddtpSommerzeitVon.SelectedDate = New Date(DatePart(DateInterval.Year, Date.Today), DatePart(DateInterval.Month, My.Settings.SommerZeitVon), Math.Min(DatePart(DateInterval.Day, My.Settings.SommerZeitVon), Date.DaysInMonth(DatePart(DateInterval.Year, Date.Today), DatePart(DateInterval.Month, My.Settings.SommerZeitVon))))
            ' The end date is normalised the same way as the start date, on its own, so its order
            ' relative to the start date is not compared here.
            Me.raddtpSommerzeitBis.SelectedDate = New Date(DatePart(DateInterval.Year, Date.Today), DatePart(DateInterval.Month, My.Settings.SommerZeitBis), Math.Min(DatePart(DateInterval.Day, My.Settings.SommerZeitBis), Date.DaysInMonth(DatePart(DateInterval.Year, Date.Today), DatePart(DateInterval.Month, My.Settings.SommerZeitBis))))

            ' blnEnable is True at this point, so the OK button is always enabled on open.
            Me.radbtnOK.IsEnabled = blnEnable
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both buttons, and sender tells them apart. Settings are saved and the
    ''' window closes in both cases. If any step throws, the error is shown, and Save and Close are
    ''' skipped. Values already assigned to My.Settings stay changed in memory.
    ''' </summary>
    Private Sub Event_radbtnOKAbbrechen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is Me.radbtnOK Then
                ' IsChecked is nullable, so an indeterminate state (Nothing) falls to the Else
                ' branch and stores 0.
                If chkVorBelegungKein.IsChecked = True Then
                    My.Settings.VorbelegungAktuell = 1
                Else
                    My.Settings.VorbelegungAktuell = 0
                End If

                ' SelectedDate.Value throws when no date is picked. That exception lands in the
                ' Catch, before Save, so the window stays open.
                My.Settings.SommerZeitVon = Me.raddtpSommerzeitVon.SelectedDate.Value
                My.Settings.SommerZeitBis = Me.raddtpSommerzeitBis.SelectedDate.Value

                ' Value.Value throws if a numeric box is empty. Each value is written with two
                ' decimals, and a fixed "0" is appended as the seventh field. For example, Monday
                ' 8 and Friday 6.5 with the rest 0 give "8.00|0.00|0.00|0.00|6.50|0.00|0" under an
                ' invariant-style culture, and commas under a German one.
                My.Settings.Sommer_AZ = Me.radnumMontagAZSommer.Value.Value.ToString("0.00") & "|" & Me.radnumDienstagAZSommer.Value.Value.ToString("0.00") & "|" & Me.radnumMittwochAZSommer.Value.Value.ToString("0.00") & "|" & Me.radnumDonnerstagAZSommer.Value.Value.ToString("0.00") & "|" & Me.radnumFreitagAZSommer.Value.Value.ToString("0.00") & "|" & Me.radnumSamstagAZSommer.Value.Value.ToString("0.00") & "|0"
                ' The Winter AZ string is built in the same Monday-to-Saturday order plus a
                ' trailing "0", so reloading finds seven fields.
                My.Settings.Winter_AZ = Me.radnumMontagAZWinter.Value.Value.ToString("0.00") & "|" & Me.radnumDienstagAZWinter.Value.Value.ToString("0.00") & "|" & Me.radnumMittwochAZWinter.Value.Value.ToString("0.00") & "|" & Me.radnumDonnerstagAZWinter.Value.Value.ToString("0.00") & "|" & Me.radnumFreitagAZWinter.Value.Value.ToString("0.00") & "|" & Me.radnumSamstagAZWinter.Value.Value.ToString("0.00") & "|0"

                'Sommer
                Dim strLANummer As String = String.Empty
                If IsNothing(Me.radcboMontagLASommer.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboMontagLASommer.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboDienstagLASommer.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboDienstagLASommer.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboMittwochLASommer.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboMittwochLASommer.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboDonnerstagLASommer.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboDonnerstagLASommer.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboFreitagLASommer.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboFreitagLASommer.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboSamstagLASommer.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboSamstagLASommer.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If
                ' Appending "0" makes the Summer string exactly seven fields, which the
                ' upper-bound check on load expects.
                strLANummer = strLANummer & "0"
                My.Settings.Sommer_LA = strLANummer


                'Winter
                strLANummer = String.Empty
                ' Winter numbers are collected in the same order, with "0" for an empty selection.
                If IsNothing(Me.radcboMontagLAWinter.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboMontagLAWinter.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboDienstagLAWinter.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboDienstagLAWinter.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboMittwochLAWinter.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboMittwochLAWinter.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboDonnerstagLAWinter.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboDonnerstagLAWinter.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboFreitagLAWinter.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboFreitagLAWinter.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                If IsNothing(Me.radcboSamstagLAWinter.SelectedItem) = True Then
                    strLANummer = strLANummer & "0" & "|"
                Else
                    strLANummer = strLANummer & CType(Me.radcboSamstagLAWinter.SelectedItem, DataObjects.DataObjectLohnart).Nummer & "|"
                End If

                ' The Winter string ends in "|" without a final "0". Split still returns seven
                ' elements, the last one empty, so the load check accepts it, and index 6 is never
                ' read.
                My.Settings.Winter_LA = strLANummer
            End If

            ' Save runs for OK and for Abbrechen alike. With Abbrechen, it persists whatever
            ' My.Settings already holds, including strings reset to zeros during loading.
            My.Settings.Save()
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Pairs each AZ box with the combo box of the same weekday and season. Positive values require
    ''' a Lohnart, and zero or negative values clear it. The handler is attached only to these
    ''' twelve boxes, so one Case always assigns cboLA.
    ''' </summary>
    Private Sub Event_radnumAZ_LostFocus(sender As Object, e As RoutedEventArgs) Handles radnumMontagAZSommer.LostFocus, radnumDienstagAZSommer.LostFocus, radnumMittwochAZSommer.LostFocus, radnumDonnerstagAZSommer.LostFocus, radnumFreitagAZSommer.LostFocus, radnumSamstagAZSommer.LostFocus, radnumMontagAZWinter.LostFocus, radnumDienstagAZWinter.LostFocus, radnumMittwochAZWinter.LostFocus, radnumDonnerstagAZWinter.LostFocus, radnumFreitagAZWinter.LostFocus, radnumSamstagAZWinter.LostFocus
        Try
            ' Value.Value throws when the box is empty. The Catch then shows the error, and the
            ' combo box is left as it was.
            Dim dblAZ As Double = DirectCast(sender, RadNumericUpDown).Value.Value
            Dim cboLA As Telerik.Windows.Controls.RadComboBox
            ' Select Case True picks the first Case whose expression is True, here the one whose
            ' control is the sender by reference.
            Select Case True
                Case sender Is radnumMontagAZSommer
                    cboLA = Me.radcboMontagLASommer
                Case sender Is radnumDienstagAZSommer
                    cboLA = Me.radcboDienstagLASommer
                Case sender Is radnumMittwochAZSommer
                    cboLA = Me.radcboMittwochLASommer
                Case sender Is radnumDonnerstagAZSommer
                    cboLA = Me.radcboDonnerstagLASommer
                Case sender Is radnumFreitagAZSommer
                    cboLA = Me.radcboFreitagLASommer
                Case sender Is radnumSamstagAZSommer
                    cboLA = Me.radcboSamstagLASommer


                Case sender Is radnumMontagAZWinter
                    cboLA = Me.radcboMontagLAWinter
                Case sender Is radnumDienstagAZWinter
                    cboLA = Me.radcboDienstagLAWinter
                Case sender Is radnumMittwochAZWinter
                    cboLA = Me.radcboMittwochLAWinter
                Case sender Is radnumDonnerstagAZWinter
                    cboLA = Me.radcboDonnerstagLAWinter
                Case sender Is radnumFreitagAZWinter
                    cboLA = Me.radcboFreitagLAWinter
                Case sender Is radnumSamstagAZWinter
                    cboLA = Me.radcboSamstagLAWinter
            End Select

            ' For example, entering 7.5 in Tuesday Winter while radcboDienstagLAWinter is empty
            ' selects its first item and opens the drop-down so the user can change it. An
            ' existing selection is kept.
            If dblAZ > 0 Then
                If IsNothing(cboLA.SelectedItem) = True Then
                    cboLA.SelectedIndex = 0
                    cboLA.IsDropDownOpen = True
                End If
            Else
                ' With a value of 0 or less, any Lohnart is cleared, so it is saved as "0" for
                ' that day.
                cboLA.SelectedItem = Nothing
            End If

        Catch ex As Exception
            ' Errors from this handler are only displayed, and the user can continue editing.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


End Class
