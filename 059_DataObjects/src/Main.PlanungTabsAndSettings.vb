' Keeps the planning tabs, the settings panels and the day picker of the main window in step with
' the shared state in AppSettings and My.MySettings.Default. A date picked in raddtpTagesplanung
' first passes a holiday check, then SelectedDateChanged stores it in AppSettings.SelectedDate
' before the daily planning and, if its tab is shown, the employee schedule are rebuilt from that
' value. Switching tabs on radtabPlanung refreshes whichever view becomes visible, and entering
' radtabitmStundenerfassung locks the rest of the navigation through LockLohnwerte. The apply
' buttons copy control values into user settings or AppSettings.Einstellungen. The master-data
' button reloads every dependent list after its modal dialog closes.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Transactions
Imports System.Windows.Threading
Imports Calvario.AppLicenseCheck
Imports Calvario.AppLicenseCheck.Contract
Imports Calvario.Configuration.Contract
Imports Codex.INetConCheck
Imports Codex.INetConCheck.Contract
Imports Codex.OpenWeatherMap
Imports Codex.OpenWeatherMap.Contract
Imports EvdaVel.Shared
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.Classes.cModelsMainView
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.DateTimeHelpers
Imports Common.VB.DateTimeHelpers.DayDuration
Imports Common.VB.DateTimeHelpers.EffortPeriodToShow
Imports Common.VB.Dialogs
Imports Common.VB.Messaging
Imports Common.VB.ServiceFactory
Imports Common.VB.StringFunctions
Imports Common.VB.Types
Imports DataObjects
Imports DataObjects.DataObjectProjekt
Imports Geocoding
Imports Geocoding.Google
Imports Microsoft.VisualBasic.CompilerServices
Imports Telerik.Windows.Controls
Imports Common
Imports System.Drawing.Printing
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Partial Public Class Main
  Inherits Window

  ''' <summary>
  ''' Rebuilds radcboBauleiter from scratch. The first item is a placeholder whose Tag is an empty
  ''' string, followed by one item per AppSettings.Mitarbeiter entry with Status 2, each tagged with
  ''' its Nummer. An item is preselected when it matches AppSettings.BauleiterNummer, or, only while
  ''' that is empty, the number saved as BauleiterPersNrLastSession. Without a match the placeholder
  ''' at index 0 is selected.
  ''' </summary>
  Private Sub SetAuswahlBauleiter()
    Try
      ' Clearing first lets the method run again without duplicating entries.
      radcboBauleiter.Items.Clear()

      Dim img As New Image With {
          .Stretch = Stretch.Uniform,
          .Source = New BitmapImage(New Uri("/WinPlaner;component/Graphics/DummyMitarbeiter_32.png", UriKind.Relative))
          }

      Dim txblk As New TextBlock With {
          .Text = "alle Bauleiter...",
          .Margin = New Thickness(5, 0, 0, 0),
          .VerticalAlignment = VerticalAlignment.Center
          }

      ' The empty Tag marks the placeholder, while employee items carry their Nummer in Tag.
      Dim lboxItem As New RadComboBoxItem With {
          .Tag = String.Empty,
          .Height = 40
          }

      ' Two columns: a fixed 35-unit column for the picture and the remaining width for the name.
      Dim grdöverI As New Grid
      With grdöverI
        .ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(35)})
        .ColumnDefinitions.Add(New ColumnDefinition)
        Grid.SetColumn(img, 0)
        Grid.SetColumn(txblk, 1)
        .Children.Add(img)
        .Children.Add(txblk)
      End With
      lboxItem.Content = grdöverI

      radcboBauleiter.Items.Add(lboxItem)

      'Setzen der im LogIn ausgewählten Bauleiter-Nummer:
      Dim bolBauleiterSet As Boolean = False
      For Each objMitarbeiter As DataObjectMitarbeiter In AppSettings.Mitarbeiter
        ' Only entries with Status 2 are offered; any other status is skipped.
        If objMitarbeiter.Status = 2 Then
          Dim strBildpfad As String = String.Empty
          ' A stored picture path is used only if it is set and the file exists at this moment;
          ' otherwise the bundled dummy picture is shown, so a missing file never reaches
          ' BitmapImage.
          If Not String.IsNullOrEmpty(objMitarbeiter.Bildpfad) AndAlso File.Exists(objMitarbeiter.Bildpfad) Then
            strBildpfad = objMitarbeiter.Bildpfad
          End If
          ' New Image, TextBlock and Grid objects are created per item because a WPF element can
          ' have only one parent; reusing the placeholder's elements would throw when they are
          ' added again.
          img = New Image With {.Stretch = Stretch.Uniform}
          If strBildpfad = String.Empty Then
            img.Source = New BitmapImage(New Uri("/WinPlaner;component/Graphics/DummyMitarbeiter_32.png", UriKind.Relative))
          Else
            img.Source = New BitmapImage(New Uri(strBildpfad, UriKind.Absolute))
          End If

          txblk = New TextBlock With {
          .Text = objMitarbeiter.Name1,
          .Margin = New Thickness(5, 0, 0, 0),
          .VerticalAlignment = VerticalAlignment.Center
          }

          lboxItem = New RadComboBoxItem With {
          .Tag = objMitarbeiter.Nummer,
          .Height = 40
          }

          grdöverI = New Grid
          With grdöverI
            .ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(35)})
            .ColumnDefinitions.Add(New ColumnDefinition)
            Grid.SetColumn(img, 0)
            Grid.SetColumn(txblk, 1)
            .Children.Add(img)
            .Children.Add(txblk)
          End With
          lboxItem.Content = grdöverI

          radcboBauleiter.Items.Add(lboxItem)
          ' A direct match on BauleiterNummer always wins. The last-session number is only
          ' consulted when BauleiterNummer is empty. If several entries carry the matching number,
          ' the last one added stays selected.
          If objMitarbeiter.Nummer = AppSettings.BauleiterNummer Then
            bolBauleiterSet = True
            radcboBauleiter.SelectedItem = lboxItem

          ElseIf String.IsNullOrEmpty(AppSettings.BauleiterNummer) And
                Not String.IsNullOrEmpty(My.MySettings.Default.BauleiterPersNrLastSession) AndAlso
                objMitarbeiter.Nummer = My.MySettings.Default.BauleiterPersNrLastSession Then
            bolBauleiterSet = True
            radcboBauleiter.SelectedItem = lboxItem
          End If
        End If
      Next

      With radcboBauleiter
        If .Items.Count = 0 Then
          .EmptyText = "keine definiert!"
        Else
          ' No match found, so index 0, the placeholder, becomes the selection.
          If IsNothing(.SelectedItem) Then
            .SelectedIndex = 0
          End If
          .IsDropDownOpen = True
          .IsDropDownOpen = False
        End If
      End With

      ' A BauleiterNummer that matched no listed entry is reset. Example: BauleiterNummer is "17"
      ' but no Status-2 entry has Nummer "17", so the placeholder is shown and the number becomes
      ' empty.
      If Not String.IsNullOrWhiteSpace(AppSettings.BauleiterNummer) And
         Not bolBauleiterSet Then
        AppSettings.BauleiterNummer = String.Empty
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_radtabitmPlanungMitarbeiter_RequestBringIntoView(sender As Object, e As RequestBringIntoViewEventArgs) Handles radtabitmPlanungMitarbeiter.RequestBringIntoView
  End Sub

#Region "Mitarbeiterplanung"

  ''' <summary>
  ''' Called on every selection of the employee planning tab and on date changes while it is shown.
  ''' It moves the schedule to AppSettings.SelectedDate and assigns a fresh view model each time, so
  ''' its data is rebuilt rather than reused.
  ''' </summary>
  Private Sub CreateDataObjectPlanungMitarbeiter()
    Try
      With Mitarbeiterplanung.radschedMitarbeiterPlanung
        .CurrentDate = AppSettings.SelectedDate

        .DataContext = New ViewModels.ViewModelMitarbeiterPlanung()
      End With

      With Mitarbeiterplanung.radschedViewTimeLineProjektÜbersicht
        ' Minor and major ticks use the same fixed interval, which gives the timeline one uniform
        ' tick spacing.
        .MinorTickLength = New FixedTickProvider(New DateTimeInterval(0, 5, 0, 0, 0))
        .MajorTickLength = New FixedTickProvider(New DateTimeInterval(0, 5, 0, 0, 0))
      End With
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Returns early until _ContentRendered is set, so selections made while the window is still
  ''' being built trigger no reloads.
  ''' </summary>
  Private Sub Event_radtabPlanung_SelectionChanged(sender As Object, e As RadSelectionChangedEventArgs) Handles radtabPlanung.SelectionChanged

    Try
      If Not _ContentRendered Then Return

      ' RemovedItems can be empty, for example on the first selection, so count and type are
      ' checked before the cast. Leaving radtabitmStundenerfassung refreshes the daily planning
      ' before the newly selected tab is handled.
      If e.RemovedItems.Count > 0 AndAlso TypeOf e.RemovedItems(0) Is RadTabItem AndAlso
        DirectCast(e.RemovedItems(0), RadTabItem).Name = "radtabitmStundenerfassung" Then
        SetDataTagesplanung()
      End If

      If DirectCast(sender, RadTabControl).SelectedItem Is radtabitmPlanungDetail Then
        SetProjektDataIntoView(Nothing, False)

      ElseIf DirectCast(sender, RadTabControl).SelectedItem Is radtabitmPlanungKomfort Then
        '2017.06.13
        ProjektAnsicht.SetProjektDataIntoView(Nothing, False)

      ElseIf DirectCast(sender, RadTabControl).SelectedItem Is radtabitmPlanungMitarbeiter Then

        ' Selects radtabitmMitarbeiter first so the employee-related tab is active when the
        ' schedule is built.
        If Not radtabitmMitarbeiter.IsSelected Then radtabitmMitarbeiter.IsSelected = True
        CreateDataObjectPlanungMitarbeiter()

      ElseIf DirectCast(sender, RadTabControl).SelectedItem Is radtabitmStundenerfassung Then
        ' Uses the default False, which disables the other planning tabs, the navigation and the
        ' main menu. They stay disabled until LockLohnwerte(True) is called.
        LockLohnwerte()
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' False disables and True re-enables the same six controls. radtabitmStundenerfassung itself is
  ''' not touched, so it remains usable while everything else is locked.
  ''' </summary>
  Public Sub LockLohnwerte(Optional pbolIsEnabled As Boolean = False)
    Try

      radtabitmPlanungDetail.IsEnabled = pbolIsEnabled
      radtabitmPlanungKomfort.IsEnabled = pbolIsEnabled
      radtabitmPlanungMitarbeiter.IsEnabled = pbolIsEnabled
      radtabitmJahresübersicht.IsEnabled = pbolIsEnabled
      radoutNavigation.IsEnabled = pbolIsEnabled
      radmnuMain.IsEnabled = pbolIsEnabled

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_radcpiFarbe_SelectedColorChanged(sender As Object, e As EventArgs)
    Try

      Dim setColor As String = (DirectCast(sender, RadColorPicker).SelectedColor).ToString

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_radbtnMitarbeiterplanungÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnMitarbeiterplanungÜbernehmen.Click
    '**********************************************************************************************************************
    ' Änderungen zu den Standardeinstellungen übernehmen
    ' Angefügt am 14.10.2014
    '**********************************************************************************************************************
    Try

      ' Only updates the in-memory user setting; it is written to disk when
      ' My.MySettings.Default.Save runs, as in Event_radbtnProjektplanungÜbernehmen_Click.
      My.MySettings.Default.MitarbeiterplanungProjektColor = New SolidColorBrush(radcpiFarbe.SelectedColor)
      radobiProjekte.IsSelected = True 'Sicherstellen, dass Userkontrol auf TabItem2 ist

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_chkTagesplanungAutoUploadToSelreVex_Checked(sender As Object, e As RoutedEventArgs) Handles chkTagesplanungAutoUploadToSelreVex.Checked
    Try
      ' The check is refused only when the company setting is still off and neither registration
      ' flag is set. The operands use non-short-circuit And, so all three are evaluated. Once the
      ' company setting is on, a re-check is accepted without inspection.
      If Not AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToSelreVex And
         Not EvdaVelInterface.Instance.AlteAppsRegistriert And Not EvdaVelInterface.Instance.CodexAppProRegistriert Then
        'Es sind keine SelreVex registriert.
        MessageBox.Show($"Es sind keine SelreVex registriert.",
                        "WinPlaner - Hinweis",
                        MessageBoxButton.OK, MessageBoxImage.Information)

        ' Setting IsChecked to False raises Unchecked rather than Checked, so this handler does
        ' not run again.
        chkTagesplanungAutoUploadToSelreVex.IsChecked = False
        Return
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_chkTagesplanungAutoUploadToOutlook_Checked(sender As Object, e As RoutedEventArgs) Handles chkTagesplanungAutoUploadToOutlook.Checked
    Try
      ' Same pattern as the auto-upload check above: unless the company setting is already on,
      ' checking the box requires a calendar to be selected in radcboOutlookKalender first.
      If Not AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToOutlook And
        String.IsNullOrEmpty(radcboOutlookKalender.SelectedItem) Then
        MessageBox.Show($"Bitte wählen Sie zuerst den Outlook-Kalender aus.",
                       "WinPlaner - Hinweis",
                       MessageBoxButton.OK, MessageBoxImage.Information)

        chkTagesplanungAutoUploadToOutlook.IsChecked = False
        Return
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_btnOutlookKalenderLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnOutlookKalenderLöschen.Click
    Try
      ' With no selection, the next apply stores Nothing as the company calendar setting.
      radcboOutlookKalender.SelectedItem = Nothing
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_radbtnPerfÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnPerfÜbernehmen.Click
    Try
      ' The checkbox is inverted: checked means the count is hidden. Comparing the nullable
      ' IsChecked with = True treats an indeterminate state as unchecked, which turns the count
      ' on.
      AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen = If(chkBildAnzNichtAnzeigen.IsChecked = True, False, True)

      radgrdcolProjekteFotos.IsVisible = AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen
      ' The project list is reloaded only when the count is turned on, because the third argument
      ' asks the query to include it. Turning it off just hides the column and keeps the current
      ' list.
      If AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen Then
        Dim strMsg As String = ""

        ' The second argument is True whenever chkAlleProjekte is not explicitly checked.
        AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(strMsg, Not chkAlleProjekte.IsChecked = True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
        AppSettings.ProjektList.Sort(AddressOf DataObjectProjekt.SortProjekteByPrjNrDesc)

        ' The grid shows only entries whose Arbeitsauftrag is False, in descending project-number
        ' order.
        radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) Not f.Arbeitsauftrag)
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_radbtnProjektplanungÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektplanungÜbernehmen.Click
    '**********************************************************************************************************************
    ' Änderungen zu den Standardeinstellungen übernehmen
    ' Angefügt am 14.10.2014
    '**********************************************************************************************************************
    Try
      With My.MySettings.Default
        .ProjektHeightDetail = radnumPrjFensterHeightDetail.Value
        .ProjektWidthDetail = radnumPrjFensterWidthDetail.Value
        .ProjektHeightKomfort = radnumPrjFensterHeightKomfort.Value
        .ProjektWidthKomfort = radnumPrjFensterWidthKomfort.Value
        .ProjektColHeader1 = txtPrjColHeader1.Text
        .ProjektColHeader1Visible = chkPrjColHeader1.IsChecked
        .ProjektColHeader2 = txtPrjColHeader2.Text
        .ProjektColHeader2Visible = chkPrjColHeader2.IsChecked

        ' IsChecked is nullable. If it is Nothing, the <> comparison yields Nothing, which If
        ' treats as False, so the stored value stays unchanged.
        If .TabControlTagesplanungMehrzeilig <> chkTabControlTagesplanungMehrzeilig.IsChecked Then
          .TabControlTagesplanungMehrzeilig = chkTabControlTagesplanungMehrzeilig.IsChecked
        End If

        .ProjektBLColor = New SolidColorBrush(radcpiFarbeProjektBLColor.SelectedColor)
        .ProjektTLColor = New SolidColorBrush(radcpiFarbeProjektTLColor.SelectedColor)
        .ProjektVMNMColor = New SolidColorBrush(radcpiFarbeProjektVMNMColor.SelectedColor)
        '2017.05.18
        .ProjektÜbersichtProjektColor = New SolidColorBrush(radcpiFarbeProjektÜbersicht.SelectedColor)

        If .NotizenAnzeigen <> chkNotizenAnzeigen.IsChecked Then
          .NotizenAnzeigen = chkNotizenAnzeigen.IsChecked
          ' The notes row is resized immediately, to 45 units or collapsed to 0, but only when the
          ' flag actually changed.
          If .NotizenAnzeigen Then
            rowNotizen.Height = New GridLength(45)
          Else
            rowNotizen.Height = New GridLength(0)
          End If
        End If

        .SamstagArbeitstag = chkSamstagArbeitstag.IsChecked
        .ArbeitFeiertagZulassen = chkArbeitFeiertagZulassen.IsChecked

        ' Save writes only the user settings above. The company values assigned next go to
        ' AppSettings.Einstellungen.Firma and are not persisted by this call.
        .Save()

        AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToSelreVex = chkTagesplanungAutoUploadToSelreVex.IsChecked
        AppSettings.Einstellungen.Firma.TagesplanungUploadZeitraumTage = radnumTagesplanungUploadZeitraumTage.Value
        AppSettings.Einstellungen.Firma.InAktivWochen = radnumProjekteAnzeigenInaktiv.Value
        AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToOutlook = chkTagesplanungAutoUploadToOutlook.IsChecked
        AppSettings.Einstellungen.Firma.OutlookKalender = radcboOutlookKalender.SelectedItem
      End With

      radobiProjekte.IsSelected = True 'Sicherstellen, dass Userkontrol auf TabItem2 ist

      '2016.06.06, Setzen der Daten in der Projektübersicht
      If radtabPlanung.SelectedItem Is radtabitmPlanungDetail Then
        SetProjektDataIntoView(Nothing, False)

      ElseIf radtabPlanung.SelectedItem Is radtabitmPlanungKomfort Then
        ProjektAnsicht.SetProjektDataIntoView(Nothing, False)
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' One handler serves six buttons. The sender picks the start tab passed to Stammdaten, in this
  ''' order: employees 0, vehicles 1, machines 2, wage types 3, columns 4, project standards 5.
  ''' Example: radbtnStammdatenKolonnen opens the dialog on tab 4.
  ''' </summary>
  Private Sub Event_radbtnStammdaten_Click(sender As Object, e As RoutedEventArgs) Handles radbtnStammdatenMitarbeiter.Click, radbtnStammdatenKolonnen.Click, radbtnStammdatenFahrzeuge.Click, radbtnStammdatenMaschinen.Click, radbtnStammdatenLohnarten.Click, radbtnStammdatenProjektStandard.Click
    Try
      Dim intTab As Integer = 0

      Select Case True
        Case sender Is radbtnStammdatenMitarbeiter
          intTab = 0
        Case sender Is radbtnStammdatenFahrzeuge
          intTab = 1
        Case sender Is radbtnStammdatenMaschinen
          intTab = 2
        Case sender Is radbtnStammdatenLohnarten
          intTab = 3
        Case sender Is radbtnStammdatenKolonnen
          intTab = 4
        Case sender Is radbtnStammdatenProjektStandard
          intTab = 5
      End Select

      Dim stammdaten As New Stammdaten(intTab) With {
          .WindowStartupLocation = WindowStartupLocation.CenterScreen,
          .Title = "Stammdaten..."
          }
      ' ShowDialog blocks until the dialog closes. Because master data may have changed there,
      ' everything below is reloaded unconditionally afterwards.
      stammdaten.ShowDialog()

      'Datagrids neu belegen:
      radgrdMitarbeiter.ItemsSource = AppSettings.Mitarbeiter
      radgrdMaschinen.ItemsSource = AppSettings.Maschinen
      radgrdFahrzeuge.ItemsSource = AppSettings.Fahrzeuge
      AppSettings.Projekte = PlanData.ProjektData.GetDataProjekteTagesplanung(Date.MinValue, False, False)

      '2023.12.13
      AppSettings.Kolonnen = PlanData.ProjektData.GetDataKolonnen(True)
      radcboKolonne.ItemsSource = AppSettings.Kolonnen
      ' Selects the first Kolonne when any exist; an empty list leaves the combo without a
      ' selection.
      If AppSettings.Kolonnen.Count > 0 Then
        radcboKolonne.SelectedIndex = 0
      End If

      Dim strMsg As String = ""
      AppSettings.ProjektListStandard = PlanData.ProjektData.GetDataProjektAuswahlStandard(strMsg)

      'Tagesplanung neue Datasource!:
      SetDataTagesplanung()
      '2016.06.06, Setzen der Daten in der Projektübersicht
      SetProjektDataIntoView(Nothing, False)

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub


#End Region

  ''' <summary>
  ''' Central entry for date changes. Setting raddtpTagesplanung.SelectedDate below raises
  ''' SelectionChanged again and calls back here with the same date. The equality check at the top
  ''' ends that second pass, so no loop occurs.
  ''' </summary>
  Private Sub SelectedDateChanged(pdatSelectedDate As DateTime)
    Try
      If AppSettings.SelectedDate <> pdatSelectedDate Then

        ' AppSettings.SelectedDate is updated first because SetDataTagesplanung and
        ' CreateDataObjectPlanungMitarbeiter read it.
        AppSettings.SelectedDate = pdatSelectedDate
        txbWochentag.Text = DateTimeFunctions.GetWochentag(AppSettings.SelectedDate, False)

        ' If the picker holds no date, the <> comparison yields Nothing, and OrElse then reaches
        ' the IsNothing test, so an empty picker is also filled.
        If raddtpTagesplanung.SelectedDate <> pdatSelectedDate OrElse IsNothing(raddtpTagesplanung.SelectedDate) Then
          raddtpTagesplanung.SelectedDate = pdatSelectedDate
        End If

        ' DisplayDate moves the visible calendar page to the new date.
        If IsNothing(raddtpTagesplanung.DisplayDate) Or raddtpTagesplanung.DisplayDate <> pdatSelectedDate Then
          raddtpTagesplanung.DisplayDate = pdatSelectedDate
        End If

        SetDataTagesplanung()
        ' The employee schedule is rebuilt only while its tab is visible. Otherwise it is built on
        ' the next selection of that tab.
        If radtabitmPlanungMitarbeiter.IsSelected Then
          CreateDataObjectPlanungMitarbeiter()
        End If


        UpdateLayoutPlanung()
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the notes text only when _Notizen holds the loaded value and the text differs from it,
  ''' then updates _Notizen so an unchanged text is not written twice. The text is stored under
  ''' AppSettings.SelectedDate, so running this after that date has moved would file it under the
  ''' new day.
  ''' </summary>
  Private Function CheckNotizen()
    Try
      If Not IsNothing(_Notizen) Then
        If txtNotizen.Text <> _Notizen Then
          PlanData.ProjektData.SetDataNotizen(AppSettings.SelectedDate, txtNotizen.Text)
          _Notizen = txtNotizen.Text
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Function

  Private Sub Event_raddtpTagesplanung_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles raddtpTagesplanung.SelectionChanged
    Try
      If TypeOf sender Is RadDatePicker Then
        Dim datTag As Date = CType(sender, RadDatePicker).SelectedDate

        ' The holiday check applies only when ArbeitFeiertagZulassen is off.
        If Not My.MySettings.Default.ArbeitFeiertagZulassen Then
          Dim strFeiertag As String = String.Empty

          If PlanBZPData.IsFeiertag(datTag, strFeiertag) Then
            '2024.04.11
            CdMsgBox.ShowMsg($"Bei dem ausgewählten Tag handelt es sich um einen Feiertag ({strFeiertag}).{vbCrLf}Die Bearbeitung an Feiertagen ist lt. Einstellung " &
                               "in der Konfiguration nicht erlaubt. Sie können dies bei Bedarf in der Konfiguration im Menüpunkt [Tagesplanung] ändern.",
                             "Arbeiten an Feiertagen...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)

            ' A holiday pick is rejected by restoring the current AppSettings.SelectedDate.
            ' Writing it back to the picker re-enters this handler with the old date, and the call
            ' below then finds the date unchanged and does nothing.
            datTag = AppSettings.SelectedDate
            CType(sender, RadDatePicker).SelectedDate = datTag
          End If
        End If

        SelectedDateChanged(datTag)
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

End Class
