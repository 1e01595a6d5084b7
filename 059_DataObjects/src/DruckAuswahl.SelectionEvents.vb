' Event handlers and helpers for a print-selection user control: they pick projects, employees and
' construction diaries and prepare the settings for the print lists. GetProjekte is the shared
' route for project choice: it shows a find-list dialog and returns the chosen projects, and both
' the image-documentation combo and the construction-diary search call it. Several handlers write
' to VM.DruckListen.Modul, and the expander collapse handler clears it. Every handler catches its
' own exceptions and shows them through CdMsgBox.ShowErr, so an error never leaves the control.
Imports System.Windows
Imports System.Windows.Controls

Imports DataObjects
Imports Common.VB.Dialogs
Imports Common.VB.UserControls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Navigation
Imports System.IO

Partial Public Class DruckAuswahl
  Inherits UserControl

#Region "Controls..."

#End Region

#Region "Private Methods..."

#Region "Projekt abfragen..."

  ''' <summary>
  ''' Shows the project find-list with three read-only, sortable columns (number, Suchbegriff,
  ''' Bezeichnung) and returns the picked projects in the given selection mode. It returns an empty
  ''' list, not Nothing, when nothing is picked or an exception occurs, so callers can test Count
  ''' directly.
  ''' </summary>
  Private Function GetProjekte(ByVal penuSelectionMode As SelectionMode) As List(Of DataObjectProjekt)

    Dim ProjektListe As New List(Of DataObjectProjekt)

    Try

      'Liste der Spalten für die Anzeige zusammenstellen
      Dim arrAnzeigeSpalten As New List(Of FindListUserControl.FieldInfo)

      'Projekt-Nr.
      arrAnzeigeSpalten.Add(New FindListUserControl.FieldInfo With {.FieldName = "PrjNr", .Header = "Projekt-Nr.", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New GridViewLength(70)})

      arrAnzeigeSpalten.Add(New FindListUserControl.FieldInfo With {.FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})

      'Bezeichnung
      arrAnzeigeSpalten.Add(New FindListUserControl.FieldInfo With {.FieldName = "PrjBezeichnung", .Header = "Bezeichnung", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True})

      'Zeigen des FindListDialogs mit Grunddaten zur Selektion...
      Dim datObject As List(Of Object)
      Dim strMsg As String = ""

      ' The hint about holding CTRL is passed only in Extended mode; in Single mode the hint
      ' argument is an empty string.
      datObject = FindList.ShowFindList(
                  PlanData.ProjektData.GetDataProjektAuswahl(strMsg, False, False).OfType(Of Object).ToList,
                  arrAnzeigeSpalten, "Auswahl Projekte...", penuSelectionMode, True, "",
                  If(penuSelectionMode = SelectionMode.Extended, "Tipp: Bei gehaltener STRG-Taste können mehrere Projekte ausgewählt werden.", ""))

      'Ergebnis verarbeiten...
      If datObject.Count > 0 Then
        ' OfType keeps only DataObjectProjekt entries, so any other object the dialog hands back
        ' is dropped rather than causing a cast error.
        ProjektListe = datObject.OfType(Of DataObjectProjekt).ToList
      End If

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try

    Return ProjektListe

  End Function

#End Region

#Region "Dokumentation..."

#Region "Bilddokumentation"

  Private Sub Event_hypBildDokuProjekteAktualisieren_Click(sender As Object, e As RoutedEventArgs) Handles hypBildDokuProjekteAktualisieren.Click
    Try
      ' Collapsing and then expanding again raises both expander events: the collapse runs
      ' Event_radexpDruck_Collapsed for this expander, which clears Modul and hides its print
      ' button, and the expand then reruns whatever reacts to expansion before the project combo
      ' is opened.
      With Me.radexpDruckBilddoku
        .IsExpanded = False
        .IsExpanded = True
        Me.radcboProjektAuswahl.IsDropDownOpen = True
      End With
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_hypBautagebücherTagesplanungProjekteAktualisieren_Click(sender As Object, e As RoutedEventArgs) Handles hypBautagebücherTagesplanungProjekteAktualisieren.Click
    Try
      ' Same collapse-then-expand refresh as the image-documentation link, here for the
      ' diary/day-planning expander, and it also ends by opening the project combo.
      With Me.radexpDruckBautagebuchTagesplanung
        .IsExpanded = False
        .IsExpanded = True
        Me.radcboProjektAuswahl.IsDropDownOpen = True
      End With
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "RTF-Dokumentation"

  Private Sub Event_hypDokuRTF_Click(sender As Object, e As RoutedEventArgs) Handles btnBildDokuKopftextRTF.Click
    Try
      Dim objProjekt As DataObjectProjekt = CType(Me.radcboProjektAuswahl.SelectedItem, DataObjectProjekt)
      ' An item with Index 0 is the 'Projekt suchen' entry, which
      ' Event_radcboProjektAuswahl_DropDownClosed turns into a search, so it cannot be printed as
      ' a project.
      If IsNothing(objProjekt) OrElse objProjekt.Index = 0 Then
        MessageBox.Show("Bitte wählen Sie ein Projekt aus oder wählen Sie innerhalb der Projektliste die Funktion 'Projekt suchen'.", "Druckauswahl: Bilder-Dokumentation", MessageBoxButton.OK, MessageBoxImage.Information)
        Me.radcboProjektAuswahl.IsDropDownOpen = True
        Exit Sub
      End If
      Dim strPath As String = AppSettings.VelvelorPathClient + "WinRTF"
      ' The executable is checked before starting so a missing program gives a readable message
      ' instead of a start exception.
      If Not File.Exists(strPath + "\WinRTFLight.exe") Then
        MessageBox.Show("Das Druckprogramm (WinRTFLight.exe) liegt nicht im Ordner: " + vbCrLf + strPath + " vor.", "", MessageBoxButton.OK, MessageBoxImage.Information)
        Exit Sub
      End If
      ' The project key is a prefix plus the number with any double quotes removed, so it cannot
      ' end the quoted argument early; for example Reparatur = True and PrjNr 12"34 give
      ' PrjRepNr="R1234", and Reparatur = False gives a "P" prefix.
      Dim strArgument As String = String.Format("ConnectionString=""{0}"" PrjRepNr=""{1}{2}"" RTF_ID=""1000""", AppSettings.ConnectionString_SQLClient, If(objProjekt.Reparatur, "R", "P"), Replace(objProjekt.PrjNr, """", ""))
      ' Using disposes only the Process object after Start; the started program keeps running on
      ' its own and is not awaited.
      Using objProcess As New Process
        With objProcess.StartInfo
          .FileName = strPath + "\WinRTFLight.exe"
          .Arguments = strArgument
          .CreateNoWindow = False
        End With
        objProcess.Start()
      End Using
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "Projekt suchen"
  'Hier: nach Projekten (Bilder zugeordnet), die noch nicht im rad-ComboBox aufgenommen worden sind...

  ''' <summary>
  ''' Setzt den Index des Elementes auf 1 und hängt das Element ans Ende der Liste an
  ''' </summary>
  Private Sub Event_radcboProjektAuswahl_DropDownClosed(sender As Object, e As EventArgs) Handles radcboProjektAuswahl.DropDownClosed
    Try
      ' Only the Index 0 search entry triggers anything here; closing the drop-down on a normal
      ' project does nothing.
      Dim objProjekt As DataObjectProjekt = CType(CType(sender, RadComboBox).SelectedItem, DataObjectProjekt)
      If IsNothing(objProjekt) = False AndAlso objProjekt.Index = 0 Then
        'Projekt suchen...
        Dim arrProjekte As List(Of DataObjectProjekt) = GetProjekte(SelectionMode.Single)
        ' The dialog runs in Single mode, so at most the first entry matters; an empty result
        ' leaves objProjekt as Nothing and nothing more happens.
        objProjekt = If(arrProjekte.Count > 0, arrProjekte(0), Nothing)
        If IsNothing(objProjekt) = False Then
          'Projekt kann nur dann aufgenommen werden, wenn Bilder zugeordnet sind...
          Dim intCount As Integer = GetAnzahlBilder(objProjekt.PrjNr, objProjekt.Reparatur)
          ' A project with no assigned images is refused with a message and is not added to the
          ' combo.
          If intCount = 0 Then
            MessageBox.Show("Dem Projekt: " & objProjekt.PrjNr & " (Suchbegriff:" & If(String.IsNullOrEmpty(objProjekt.Suchbegriff), "kein", objProjekt.Suchbegriff) & ") wurden keine Bilder zugeordnet.", "Projekt für Bilddokumentation", MessageBoxButton.OK, MessageBoxImage.Information)
          Else
            ' The display text shows the number and image count on one line and Suchbegriff on the
            ' next, for example PrjNr 4711 with 12 images gives "4711 (12 Bilder)" then the
            ' Suchbegriff.
            objProjekt.PrjBezeichnung = objProjekt.PrjNr & " (" & intCount.ToString & " Bilder)" & vbCrLf & objProjekt.Suchbegriff
            objProjekt.Index = 1 '--> IsDefault...
            'das neue Projekt ebenfalls an die ItemSource-List "anhängen"...
            Dim Projekte As List(Of DataObjectProjekt) = CType(Me.radcboProjektAuswahl.ItemsSource, List(Of DataObjectProjekt))
            Projekte.Add(objProjekt)
            With Me.radcboProjektAuswahl
              ' Setting ItemsSource to Nothing first forces a rebind; assigning the same list
              ' instance again on its own would not make the combo show the appended item.
              .ItemsSource = Nothing
              .ItemsSource = Projekte
              .SelectedItem = objProjekt
            End With
          End If
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#End Region

#Region "betrifft alle Listen"

  Private Sub Event_radexpDruck_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpDruckArbeitseinteilungTag.Collapsed, radexpDruckArbeitseinteilungWoche.Collapsed, radexpDruckTagesplanungProjektbezogen.Collapsed, radexpDruckKolonnenÜbersichtWoche.Collapsed, radexpDruckMitarbeiterÜbersichtMonat.Collapsed, radexpDruckMitarbeiterÜbersichtJahr.Collapsed, radexpDruckAbwesenheitJahresübersicht.Collapsed, radexpDruckDokumenationArbeitszeit.Collapsed, radexpDruckZollListe.Collapsed, radexpDruckBilddoku.Collapsed, radexpDruckBautagebuchProjekt.Collapsed, radexpDruckBautagebuchTagesplanung.Collapsed, radexpDruckProjektStundenNachweis.Collapsed
    Try
      ' Modul is cleared on every collapse, even if no print button is found in the header below.
      VM.DruckListen.Modul = ""
      If TypeOf (sender) Is RadExpander Then
        ' Headers that are not a Panel are skipped quietly, and only the expander events listed in
        ' Handles reach this code.
        Dim Header As Panel = TryCast(CType(sender, RadExpander).Header, Panel)
        If IsNothing(Header) = False Then
          'Der Header besteht aus Expander-Pfeil und 2. Panel (HorizontalAlignment="Right")
          'In diesem Panel ist der Druck-Button vorhanden...
          For Each el As UIElement In Header.Children
            If TypeOf el Is StackPanel Then
              'letzter Header...
              Dim Child As UIElementCollection = DirectCast(el, StackPanel).Children
              For Each el2 As UIElement In Child
                ' Only the first Button in the first StackPanel that holds one is hidden; Exit Sub
                ' ends the whole search there.
                If TypeOf el2 Is Button Then
                  CType(el2, Button).Visibility = Windows.Visibility.Collapsed
                  Exit Sub
                End If
              Next
            End If
          Next
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "Bautagebuch"

#Region "Projektauswahl"

  Private Sub Event_radbtnBautagebuchProjektSuchen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles radbtnBautagebuchProjektSuchen.Click, hypBautagebuchProjektSuchen.Click
    Try
      ' The project text and the diary overview are cleared before the dialog opens, so cancelling
      ' leaves both empty rather than showing the previous project.
      Me.txbBautagebuchProjekt.Text = String.Empty
      VM.BautagebücherÜbersicht.Clear()
      Dim arrProjekte As List(Of DataObjectProjekt) = GetProjekte(SelectionMode.Single)
      Dim objProjekt As DataObjectProjekt = If(arrProjekte.Count > 0, arrProjekte(0), Nothing)
      If IsNothing(objProjekt) = False Then
        Me.txbBautagebuchProjekt.Text = objProjekt.PrjNr & vbCrLf & If(String.IsNullOrEmpty(objProjekt.Suchbegriff), "kein Suchbegriff", objProjekt.Suchbegriff)
        'Bautagebücher des Projekts lesen, absteigend nach Datum...
        Dim lstBT As List(Of DataObjectBautagebuchAuswahl) = Bautagebuch.GetBautagebücherProjekt(objProjekt).OrderByDescending(Function(b) b.Datum).ToList
        ' An empty result shows a message, but the empty list still goes through the add below, so
        ' the overview stays cleared.
        If lstBT.Count = 0 Then
          MessageBox.Show("Für das Projekt: " + objProjekt.PrjNr + " liegen keine Bautagebücher vor.", "Bautagebücher drucken...", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
        ' Items are added newest first, in the order set by OrderByDescending on Datum.
        lstBT.ForEach(Sub(b) VM.BautagebücherÜbersicht.Add(b))
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_hypBautagebücherMarkieren_Click(sender As Object, e As RoutedEventArgs) Handles hypBautagebücherProjekteSuchenMarkieren.Click, hypBautagebücherTagesplanungProjekteMarkieren.Click
    ' Static flags keep their values between clicks, one per list; both start True, so the first
    ' click on each link clears IsSelected on every entry, the second click sets them all again,
    ' and so on.
    Static isSelected_BTBProjekt As Boolean = True
    Static isSelected_BTBTagesplanung As Boolean = True
    Try
      If sender Is hypBautagebücherProjekteSuchenMarkieren Then
        isSelected_BTBProjekt = Not isSelected_BTBProjekt
        For Each objBTAuswahl In VM.BautagebücherÜbersicht
          objBTAuswahl.IsSelected = isSelected_BTBProjekt
        Next
      ElseIf sender Is hypBautagebücherTagesplanungProjekteMarkieren Then
        isSelected_BTBTagesplanung = Not isSelected_BTBTagesplanung
        For Each objBTAuswahl In VM.BautagebücherTagesplanung
          objBTAuswahl.IsSelected = isSelected_BTBTagesplanung
        Next
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "Bautagebuch DokuApp-Filter"

  <Obsolete>
  Private Sub Event_chkBTBDokuApp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
    Try
      ' The device filter is cleared first, so unchecking the box or cancelling the dialog leaves
      ' it empty.
      VM.DokuAppDeviceList = String.Empty
      If Me.chkBTBDokuApp.IsChecked.GetValueOrDefault Then
        Dim d As New GeräteListe
        d.WindowStartupLocation = WindowStartupLocation.CenterScreen
        d.ShowDialog()
        If Not d.Cancel Then
          Dim devices = AppSettings.DeviceList.FindAll(Function(fc) fc.IsSelected)
          If devices.Count > 0 Then
            ' The selected device IDs are joined with "|", for example IDs A and B give "A|B"; if
            ' no device is selected the filter stays empty.
            Dim strDeviceList As String = String.Join("|", devices.Select(Function(dev) dev.ID))
            VM.DokuAppDeviceList = strDeviceList
            CType(My.Application.MainWindow, Main).InfoPanel(String.Empty, False)
          End If
        Else
          ' On cancel the checkbox is reset, so its state matches the empty filter.
          CType(sender, CheckBox).IsChecked = False
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "Neues Bautagebuch anlegen..."

  Private Sub Event_radbtnBTBNeu_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' The clicked button's DataContext must be a DataObjectBautagebuchAuswahl; the diary is
      ' created with the firm's diary settings and opened for editing only if creation returns
      ' True.
      Dim objBTBAuswahl As DataObjectBautagebuchAuswahl = CType(CType(sender, RadButton).DataContext, DataObjectBautagebuchAuswahl)
      If Bautagebuch.BautagebuchErzeugen(objBTBAuswahl,
                                         VM.Einstellungen.Firma.BTBVariante,
                                         VM.Einstellungen.Firma.BTBTätigkeitenAnzeigen,
                                         VM.Einstellungen.Firma.BTBProjektnotizenAnzeigen,
                                         VM.Einstellungen.Firma.BTBArbeitsnotizenAnzeigen,
                                         VM.Einstellungen.Firma.BTBArbeitsfortschritteAnzeigen) Then
        Bautagebuch.BautagebuchEditieren(objBTBAuswahl)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "Bautagebuch bearbeiten..."

  Private Sub Event_radbtnBTBBearb_Click(sender As Object, e As RoutedEventArgs)
    Try
      Dim objBTBAuswahl As DataObjectBautagebuchAuswahl = CType(CType(sender, RadButton).DataContext, DataObjectBautagebuchAuswahl)
      If Not File.Exists(objBTBAuswahl.FileName) Then
        MessageBox.Show("Die Bautagebuch-Datei wurde nicht gefunden." + vbNewLine + vbNewLine +
                        "Dateipfad: " + objBTBAuswahl.FileName, "WinPlaner - Hinweis", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        ' FileName ends up unchanged, but it is assigned twice, so anything that reacts to the
        ' property being set runs again after the missing-file message.
        Dim strFileName As String = objBTBAuswahl.FileName
        objBTBAuswahl.FileName = String.Empty
        objBTBAuswahl.FileName = strFileName
        Exit Sub
      End If
      Bautagebuch.BautagebuchEditieren(objBTBAuswahl)
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#End Region

#Region "Mitarbeiter..."

#Region "Arbeitseinteilung per Tag - Expander"

  Private Sub Event_radnumArbeitseinteilungTagAnzSpalten_ValueChanged(sender As System.Object, e As Telerik.Windows.Controls.RadRangeBaseValueChangedEventArgs) Handles radnumArbeitseinteilungTagAnzSpalten.ValueChanged
    Try
      ' The IsLoaded check skips events raised while the control is still initialising.
      If Me.IsLoaded = True Then
        'Bemerkungsspalten abhängig von der anzuzeigenden Anzahl Spalten aktivieren bzw. deaktivieren...
        Me.chkArbeitseinteilungTagBemerkSpalten.IsEnabled = e.NewValue.HasValue AndAlso e.NewValue.Value < 5
        If Me.chkArbeitseinteilungTagBemerkSpalten.IsEnabled = False Then
          Me.chkArbeitseinteilungTagBemerkSpalten.IsChecked = False
        End If
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

  Private Sub Event_radArbeitseinteilungTagFormatHoch_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles radArbeitseinteilungTagFormatHoch.Checked, radArbeitseinteilungTagFormatHoch.Unchecked
    Try
      If Me.IsLoaded = True Then
        ' Hoch checked gives Modul "2024"; otherwise A3 checked gives "2013", and neither gives
        ' "2001". The handler runs only when Hoch changes state.
        VM.DruckListen.Modul = If(Me.radArbeitseinteilungTagFormatHoch.IsChecked = True, "2024",
                           If(Me.radArbeitseinteilungTagFormatA3.IsChecked = True, "2013", "2001"))
        'wenn hoch, dann Bemerkungsspalten bis zu 5
        Me.chkArbeitseinteilungTagBemerkSpalten.Content = If(Me.radArbeitseinteilungTagFormatHoch.IsChecked = True, "Bemerk.-Sp.", "Bemerk.-Sp. (max. 4)")
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#Region "MA-Auswahl"

  ''' <summary>
  ''' Refills an employee combo and keeps the current choice by matching Nummer against the freshly
  ''' loaded list, since the old object is not in the new list. With pbolAlleMAAuswaehlbar an "alle
  ''' Mitarbeiter" entry with Nummer "0000" is placed at index 0.
  ''' </summary>
  Private Sub MitarbeiterAuswahlComboFuellen(pradcboMAAuswahl As RadComboBox, pbolAktiv As Boolean, pbolCheckEinAustritt As Boolean, pbolAlleMAAuswaehlbar As Boolean)
    Dim objCurrentMA As DataObjectMitarbeiter = TryCast(pradcboMAAuswahl.SelectedItem, DataObjectMitarbeiter)
    Dim lstMitarbeiter As List(Of DataObjectMitarbeiter) = PlanData.ProjektData.GetDataMitarbeiter(pbolAktiv, pbolCheckEinAustritt)
    If pbolAlleMAAuswaehlbar Then
      lstMitarbeiter.Insert(0, New DataObjectMitarbeiter With {.Name1 = "alle Mitarbeiter", .Nummer = "0000"})
    End If

    pradcboMAAuswahl.ItemsSource = lstMitarbeiter
    If IsNothing(objCurrentMA) = False Then
      ' If the previous employee is missing from the new list, for example after switching to
      ' active employees only, FirstOrDefault yields Nothing and the selection is cleared.
      pradcboMAAuswahl.SelectedItem = lstMitarbeiter.FirstOrDefault(Function(fc) fc.Nummer = objCurrentMA.Nummer)
    End If

    ' Where the "alle Mitarbeiter" entry exists, an empty selection falls back to it at index 0,
    ' so these combos are never left without a selection after refilling.
    If IsNothing(pradcboMAAuswahl.SelectedItem) And pbolAlleMAAuswaehlbar Then
      pradcboMAAuswahl.SelectedIndex = 0
    End If
  End Sub

  Private Sub Event_chkNurAktiveMA_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles chkAbwesenheitJahresübersichtNurAktiveMA.Checked,
                                                                                                  chkNurAktiveMADokumentationArbeitszeit.Checked,
                                                                                                  chkNurAktiveMAZollListe.Checked,
                                                                                                  chkAbwesenheitJahresübersichtNurAktiveMA.Unchecked,
                                                                                                  chkNurAktiveMADokumentationArbeitszeit.Unchecked,
                                                                                                  chkNurAktiveMAZollListe.Unchecked
    Try
      If Me.IsLoaded = True Then
        Dim chkNurAktiveMA = DirectCast(sender, CheckBox)
        ' The checkbox state is passed both as the active filter and as the entry/exit check, so
        ' the two are always on or off together.
        Dim conNurAktiveAnzeigen As Boolean = chkNurAktiveMA.IsChecked = True
        Dim radcboMAAuswahl As RadComboBox = Nothing
        Dim blnAlleMAAuswaehlbar As Boolean = False
        ' Each checkbox maps to its own combo; the documentation and customs-list combos offer the
        ' "alle Mitarbeiter" entry, and the yearly absence overview combo does not.
        Select Case True
          Case chkNurAktiveMA Is chkNurAktiveMADokumentationArbeitszeit
            radcboMAAuswahl = Me.radcboMitarbeiterDokumentationArbeitszeit
            blnAlleMAAuswaehlbar = True
          Case chkNurAktiveMA Is chkAbwesenheitJahresübersichtNurAktiveMA
            radcboMAAuswahl = Me.radcboMitarbeiter
            blnAlleMAAuswaehlbar = False
          Case chkNurAktiveMA Is chkNurAktiveMAZollListe
            radcboMAAuswahl = Me.radcboMitarbeiterZollListe
            blnAlleMAAuswaehlbar = True
        End Select

        MitarbeiterAuswahlComboFuellen(radcboMAAuswahl,
                                       conNurAktiveAnzeigen,
                                       conNurAktiveAnzeigen,
                                       blnAlleMAAuswaehlbar)
      End If
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
    End Try
  End Sub

#End Region

#End Region

#End Region

End Class
