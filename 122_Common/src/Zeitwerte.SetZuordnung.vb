' These routines fill the assignment panels of the Zeitwerte window from the rows selected in
' radgrdZeitwerte. Each takes the first selected row as reference and checks that every other
' selected row has the same project number, repair flag, start and end; the wage-type routine also
' requires the same wage-type number. A panel is enabled only when that check passes, and then
' txbBuchungInfo gets a summary of the reference row. The panel's grid or text boxes are filled
' from VM.Zeitwerte and the AppSettings master data. Any exception stops the routine and is shown
' through CdMsgBox.ShowErr instead of reaching the caller.
Imports System.Management
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports DataObjects
Imports ViewModels

Partial Public Class Zeitwerte
    Inherits Window

#Region "Controls"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Prepares the wage-type panel: allowed only when all selected rows share project, repair
    ''' flag, start, end and wage-type number, then radgrdLohnarten is rebuilt with one entry per
    ''' matching time value and radcboLohnart is set to that wage type.
    ''' </summary>
    Private Sub SetLohnartenZuordnung()
        Try

            ' The select-all box is cleared on every call, so it never stays checked across a
            ' change of selection, even when the panel ends up disabled.
            chkSelectAllMitarbeiterLohnart.IsChecked = False

            'Positionswerte des ersten selektierten Eintrag in Grid speichern
            Dim bIstZuordnungZulässig As Boolean = True

            ' With no selection collection nothing below runs, so the panel keeps its previous
            ' enabled state and contents.
            If Not IsNothing(radgrdZeitwerte.SelectedItems) Then
                Dim sProjektNr As String = ""
                Dim bReparatur As Boolean
                Dim dBeginn As Date
                Dim dEnde As Date
                Dim sLohnart As String = ""

                Dim _selectedItems As Collections.ObjectModel.ObservableCollection(Of Object) = radgrdZeitwerte.SelectedItems

                ' With zero selected rows the reference values stay empty or default and the panel
                ' is disabled; the comparison loop below then runs from 1 to -1 and does nothing.
                If _selectedItems.Count = 0 Then
                    bIstZuordnungZulässig = False
                Else
                    sProjektNr = DirectCast(_selectedItems(0), ZeitwertViewModel).PrjNr
                    bReparatur = DirectCast(_selectedItems(0), ZeitwertViewModel).Reparatur
                    dBeginn = DirectCast(_selectedItems(0), ZeitwertViewModel).Beginn
                    dEnde = DirectCast(_selectedItems(0), ZeitwertViewModel).Ende
                    sLohnart = DirectCast(_selectedItems(0), ZeitwertViewModel).LohnartNr
                End If

                ' Starts at index 1 because row 0 is the reference. Start and end are compared as
                ' full date-time values, so a row ending 12:30 fails against a reference ending
                ' 12:00 and the loop stops at that first mismatch. Every row must be a
                ' ZeitwertViewModel or the cast throws.
                For i As Integer = 1 To _selectedItems.Count - 1
                    If DirectCast(_selectedItems(i), ZeitwertViewModel).PrjNr <> sProjektNr _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Reparatur <> bReparatur _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Beginn <> dBeginn _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Ende <> dEnde _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).LohnartNr <> sLohnart _
                     Then
                        bIstZuordnungZulässig = False
                        Exit For
                    End If
                Next

                ' Only the enabled state is set here; the grid contents are still reset below in
                ' both cases.
                grdLohnarten.IsEnabled = bIstZuordnungZulässig

                ' MitarbeiterAuswahlListe is only a fallback for the first call; later calls find
                ' the list built by an earlier call and reset that one.
                If IsNothing(radgrdLohnarten.ItemsSource) Then
                    radgrdLohnarten.ItemsSource = MitarbeiterAuswahlListe
                End If

                ' The cast throws if ItemsSource is not a List of MitarbeiterAuswahlViewModel; the
                ' exception ends up in the Catch block.
                DirectCast(radgrdLohnarten.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s)
                                                                                                          s.IsSelected = False
                                                                                                      End Sub)

                ' In the disallowed case the old entries stay in the grid but all unchecked, and
                ' Rebind refreshes the display.
                If Not bIstZuordnungZulässig Then
                    'alle Einträge werden abgewählt, und Steuerelemente werden bei bIstZuordnungZulässig = False deaktiviert
                    radgrdLohnarten.Rebind()

                Else
                    'alle Mitarbeiter der selektieren Zeitwerte holen
                    Dim sPrjSuchbegriff As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).PrjSuchbegriff.Trim
                    ' Reads the grid's current item, not SelectedItems(0). Trim raises an
                    ' exception if the description is Nothing, which ends the routine through the
                    ' Catch block before the list is rebuilt.
                    Dim sLohnartBez As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).LohnartBez.Trim

                    'sLBelegInfo für anzuzeigenden Beleginfo-String erstellen
                    txbBuchungInfo.Text = "Projekt: " & sProjektNr & vbNewLine & sPrjSuchbegriff &
                                          vbNewLine & "Datum: " & dBeginn.ToString("dd.MM.yy") &
                                          vbNewLine & "Zeit: " & dBeginn.ToString("HH:mm") & "-" & dEnde.ToString("HH:mm") & " (" & sLohnartBez & ")"

                    ' Searches all time values in VM.Zeitwerte, not only the selected rows, so
                    ' unselected rows with the same five keys also get an entry in the list.
                    Dim lstZeitwerte As List(Of ZeitwertViewModel) =
                        VM.Zeitwerte.ToList().FindAll(Function(s) s.PrjNr = sProjektNr _
                                                          And s.Reparatur = bReparatur _
                                                          And s.Beginn = dBeginn _
                                                          And s.Ende = dEnde _
                                                          And s.LohnartNr = sLohnart
                                                     )
                    Dim _Mitarbeiter As New List(Of MitarbeiterAuswahlViewModel)

                    For Each _item As ZeitwertViewModel In lstZeitwerte
                        ' Time values whose employee number is missing from MitarbeiterStamm are
                        ' skipped, so the list can be shorter than lstZeitwerte.
                        Dim _MitarbeiterStamm As Common.VB.Data.Entities.Mitarbeiter =
                            AppSettings.MitarbeiterStamm.Find(Function(Mtrbtr) Mtrbtr.Nummer = _item.MitarbeiterNr)

                        If Not IsNothing(_MitarbeiterStamm) Then
                            Dim bIsSelected As Boolean = False

                            ' Only the employee of the grid's current row starts checked. If
                            ' matched rows belong to employees A, B and C and the current row is
                            ' B's, only B's entry is checked.
                            If _MitarbeiterStamm.Nummer = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).MitarbeiterNr Then
                                bIsSelected = True
                            End If

                            Dim _auswahlViewModel As New MitarbeiterAuswahlViewModel(_MitarbeiterStamm)
                            ' Each entry keeps the time value it came from, so an employee with
                            ' two matching rows appears twice, once per row.
                            _auswahlViewModel.Tag = _item
                            _Mitarbeiter.Add(_auswahlViewModel)

                            If bIsSelected Then
                                ' Index Count - 1 is the entry that was just added, the same
                                ' object as _auswahlViewModel.
                                _Mitarbeiter(_Mitarbeiter.Count - 1).IsSelected = bIsSelected
                            End If
                        End If
                    Next

                    'Liste zuweisen
                    radgrdLohnarten.ItemsSource = _Mitarbeiter

                    'HasSelectionChanged = False setzen, damit die Events nicht mehr greifen
                    DirectCast(radgrdLohnarten.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s)
                                                                                                              s.HasSelectionChanged = False
                                                                                                          End Sub)
                    ' The HasSelectionChanged reset runs after every IsSelected write of this
                    ' call, so any flag set during loading is cleared before the grid is redrawn.
                    radgrdLohnarten.Rebind()
                    radgrdLohnarten.ScrollIndexIntoView(0)

                    'Lohnart im Dropdown setzen
                    radcboLohnart.ItemsSource = AppSettings.LohnartenStamm

                    ' If no wage type has the reference number, the combo box keeps whatever
                    ' selection it had before.
                    Dim _lhnrt As Lohnart = AppSettings.LohnartenStamm.Find(Function(lhnrt As Lohnart) lhnrt.Nummer = sLohnart)
                    If Not IsNothing(_lhnrt) Then
                        radcboLohnart.SelectedItem = _lhnrt
                    End If

                End If
            End If

        Catch ex As Exception
            ' The empty title is passed on unchanged; the user sees the exception text and the
            ' routine simply ends.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the employee panel with the same four-key check. Unlike the other grid routines, it
    ''' does not build a new list: it checks the entries of the existing radgrdMitarbeiter source
    ''' whose employee has a matching time value.
    ''' </summary>
    Private Sub SetMitarbeiterZuordnung()
        Try
            'Positionswerte des ersten selektierten Eintrag in Grid speichern
            Dim bIstZuordnungZulässig As Boolean = True

            If Not IsNothing(radgrdZeitwerte.SelectedItems) Then
                Dim sProjektNr As String = ""
                Dim bReparatur As Boolean
                Dim dBeginn As Date
                Dim dEnde As Date

                Dim _selectedItems As Collections.ObjectModel.ObservableCollection(Of Object) = radgrdZeitwerte.SelectedItems
                If _selectedItems.Count = 0 Then
                    bIstZuordnungZulässig = False
                Else
                    sProjektNr = DirectCast(_selectedItems(0), ZeitwertViewModel).PrjNr
                    bReparatur = DirectCast(_selectedItems(0), ZeitwertViewModel).Reparatur
                    dBeginn = DirectCast(_selectedItems(0), ZeitwertViewModel).Beginn
                    dEnde = DirectCast(_selectedItems(0), ZeitwertViewModel).Ende
                End If

                For i As Integer = 1 To _selectedItems.Count - 1
                    If DirectCast(_selectedItems(i), ZeitwertViewModel).PrjNr <> sProjektNr _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Reparatur <> bReparatur _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Beginn <> dBeginn _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Ende <> dEnde _
                     Then
                        bIstZuordnungZulässig = False
                        Exit For
                    End If
                Next

                grdMitarbeiter.IsEnabled = bIstZuordnungZulässig

                ' On the first call the shared MitarbeiterAuswahlListe becomes the source, and
                ' entries of that list are checked directly.
                If IsNothing(radgrdMitarbeiter.ItemsSource) Then
                    radgrdMitarbeiter.ItemsSource = MitarbeiterAuswahlListe
                End If

                ' Every entry is unchecked first, so only employees found in the matching rows of
                ' this call end up checked.
                DirectCast(radgrdMitarbeiter.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s)
                                                                                                            s.IsSelected = False
                                                                                                        End Sub)

                If Not bIstZuordnungZulässig Then
                    'alle Einträge werden abgewählt, und Steuerelemente werden bei bIstZuordnungZulässig = False deaktiviert
                    radgrdMitarbeiter.Rebind()

                Else
                    'alle Mitarbeiter der selektieren Zeitwerte holen
                    Dim sPrjSuchbegriff As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).PrjSuchbegriff.Trim
                    Dim sLohnartBez As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).LohnartBez.Trim

                    'sLBelegInfo für anzuzeigenden Beleginfo-String erstellen
                    txbBuchungInfo.Text = "Projekt: " & sProjektNr & vbNewLine & sPrjSuchbegriff &
                                          vbNewLine & "Datum: " & dBeginn.ToString("dd.MM.yy") &
                                          vbNewLine & "Zeit: " & dBeginn.ToString("HH:mm") & "-" & dEnde.ToString("HH:mm") & " (" & sLohnartBez & ")"

                    ' The wage type is not part of the filter here, so rows of the same project
                    ' and time span but different wage types all mark their employees.
                    Dim lstZeitwerte As List(Of ZeitwertViewModel) =
                        VM.Zeitwerte.ToList().FindAll(Function(s) s.PrjNr = sProjektNr _
                                                          And s.Reparatur = bReparatur _
                                                          And s.Beginn = dBeginn _
                                                          And s.Ende = dEnde
                                                     )

                    For Each _item As ZeitwertViewModel In lstZeitwerte
                        ' Find returns the first entry with that employee number; time values of
                        ' employees not in the list are ignored.
                        Dim _lstItem As MitarbeiterAuswahlViewModel = DirectCast(radgrdMitarbeiter.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).Find(Function(s) s.Model.Nummer = _item.MitarbeiterNr)
                        If Not IsNothing(_lstItem) Then
                            _lstItem.IsSelected = True
                        End If
                    Next

                    'HasSelectionChanged = False setzen, damit die Events nicht mehr greifen
                    DirectCast(radgrdMitarbeiter.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s)
                                                                                                                s.HasSelectionChanged = False
                                                                                                            End Sub)
                    ' Rebind is needed because the IsSelected values were changed on entries
                    ' already bound to the grid.
                    radgrdMitarbeiter.Rebind()
                    radgrdMitarbeiter.ScrollIndexIntoView(0)

                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the project panel: same four-key check as the employee panel, then rebuilds
    ''' radgrdProjekt with one entry per matching time value and shows the reference project on
    ''' radbtnProjektAuswahl.
    ''' </summary>
    Private Sub SetProjektZuordnung()
        Try
            'Positionswerte des ersten selektierten Eintrag in Grid speichern
            chkSelectAllMitarbeiterProjekt.IsChecked = False

            ' Stays True only if the selection is non-empty and every row matches the reference
            ' row.
            Dim bIstZuordnungZulässig As Boolean = True

            If Not IsNothing(radgrdZeitwerte.SelectedItems) Then
                Dim sProjektNr As String = ""
                Dim bReparatur As Boolean
                Dim dBeginn As Date
                Dim dEnde As Date

                Dim _selectedItems As Collections.ObjectModel.ObservableCollection(Of Object) = radgrdZeitwerte.SelectedItems
                If _selectedItems.Count = 0 Then
                    bIstZuordnungZulässig = False
                Else
                    sProjektNr = DirectCast(_selectedItems(0), ZeitwertViewModel).PrjNr
                    bReparatur = DirectCast(_selectedItems(0), ZeitwertViewModel).Reparatur
                    dBeginn = DirectCast(_selectedItems(0), ZeitwertViewModel).Beginn
                    dEnde = DirectCast(_selectedItems(0), ZeitwertViewModel).Ende
                End If

                For i As Integer = 1 To _selectedItems.Count - 1
                    If DirectCast(_selectedItems(i), ZeitwertViewModel).PrjNr <> sProjektNr _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Reparatur <> bReparatur _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Beginn <> dBeginn _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Ende <> dEnde _
                     Then
                        bIstZuordnungZulässig = False
                        Exit For
                    End If
                Next

                ' The button caption and info text below are only refreshed in the allowed case,
                ' so a disabled panel still shows the previous project.
                grdProjekt.IsEnabled = bIstZuordnungZulässig

                If IsNothing(radgrdProjekt.ItemsSource) Then
                    radgrdProjekt.ItemsSource = MitarbeiterAuswahlListe
                End If

                'alle Mitarbeiteranzeigen und Auswahl löschen
                Dim _lstMA As List(Of MitarbeiterAuswahlViewModel) = DirectCast(radgrdProjekt.ItemsSource, List(Of MitarbeiterAuswahlViewModel))
                _lstMA.ForEach(Sub(s)
                                   s.IsSelected = False
                               End Sub)

                If Not bIstZuordnungZulässig Then
                    'alle Einträge werden abgewählt, und Steuerelemente werden bei bIstZuordnungZulässig = False deaktiviert
                    radgrdProjekt.Rebind()

                Else
                    'alle Mitarbeiter der selektieren Zeitwerte holen
                    Dim sPrjSuchbegriff As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).PrjSuchbegriff.Trim

                    'sLBelegInfo für anzuzeigenden Beleginfo-String erstellen
                    txbBuchungInfo.Text = "Projekt: " & sProjektNr & vbNewLine & sPrjSuchbegriff &
                                          vbNewLine & "Datum: " & dBeginn.ToString("dd.MM.yy") &
                                          vbNewLine & "Zeit: " & dBeginn.ToString("HH:mm") & "-" & dEnde.ToString("HH:mm")

                    ' The button caption has three lines: a fixed label, the project number and
                    ' the trimmed project search term.
                    radbtnProjektAuswahl.Content = "aktuelle Projektauswahl: " & vbNewLine & sProjektNr & vbNewLine & sPrjSuchbegriff

                    ' Wage type is not compared, so time values of several wage types with the
                    ' same project and time span each produce an entry.
                    Dim lstZeitwerte As List(Of ZeitwertViewModel) =
                        VM.Zeitwerte.ToList().FindAll(Function(s) s.PrjNr = sProjektNr _
                                                          And s.Reparatur = bReparatur _
                                                          And s.Beginn = dBeginn _
                                                          And s.Ende = dEnde
                                                     )
                    ' A new list is built on every allowed call and replaces the grid source
                    ' below; the entries reset above are not reused.
                    Dim _Mitarbeiter As List(Of MitarbeiterAuswahlViewModel) = New List(Of MitarbeiterAuswahlViewModel)

                    For Each _item As ZeitwertViewModel In lstZeitwerte
                        Dim _MitarbeiterStamm As Common.VB.Data.Entities.Mitarbeiter = AppSettings.MitarbeiterStamm.Find(Function(s) s.Nummer = _item.MitarbeiterNr)
                        If Not IsNothing(_MitarbeiterStamm) Then
                            Dim bIsSelected As Boolean = False

                            ' As in the wage-type panel, only the employee of the grid's current
                            ' row is pre-checked.
                            If _MitarbeiterStamm.Nummer = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).MitarbeiterNr Then
                                bIsSelected = True
                            End If

                            Dim _ma As New MitarbeiterAuswahlViewModel(_MitarbeiterStamm)
                            _ma.Tag = _item
                            _Mitarbeiter.Add(_ma)

                            If bIsSelected Then
                                _Mitarbeiter(_Mitarbeiter.Count - 1).IsSelected = bIsSelected
                            End If
                        End If
                    Next
                    'Liste zuweisen
                    radgrdProjekt.ItemsSource = _Mitarbeiter

                    'HasSelectionChanged = False setzen, damit die Events nicht mehr greifen
                    DirectCast(radgrdProjekt.ItemsSource, List(Of MitarbeiterAuswahlViewModel)).ForEach(Sub(s)
                                                                                                            s.HasSelectionChanged = False
                                                                                                        End Sub)
                    ' Rebind after the HasSelectionChanged reset, then scroll to the first entry
                    ' so a long list starts at its top.
                    radgrdProjekt.Rebind()
                    radgrdProjekt.ScrollIndexIntoView(0)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the activity panel: same four-key check, then copies activity and remark of the
    ''' grid's current row into the text boxes and focuses the activity field.
    ''' </summary>
    Private Sub SetTätigkeitZuordnung()
        Try
            'Positionswerte des ersten selektierten Eintrag in Grid speichern
            Dim bIstZuordnungZulässig As Boolean = True

            If Not IsNothing(radgrdZeitwerte.SelectedItems) Then
                Dim sProjektNr As String = ""
                Dim bReparatur As Boolean
                Dim dBeginn As Date
                Dim dEnde As Date

                Dim _selectedItems As Collections.ObjectModel.ObservableCollection(Of Object) = radgrdZeitwerte.SelectedItems
                If _selectedItems.Count = 0 Then
                    bIstZuordnungZulässig = False
                Else
                    sProjektNr = DirectCast(_selectedItems(0), ZeitwertViewModel).PrjNr
                    bReparatur = DirectCast(_selectedItems(0), ZeitwertViewModel).Reparatur
                    dBeginn = DirectCast(_selectedItems(0), ZeitwertViewModel).Beginn
                    dEnde = DirectCast(_selectedItems(0), ZeitwertViewModel).Ende
                End If

                For i As Integer = 1 To _selectedItems.Count - 1
                    If DirectCast(_selectedItems(i), ZeitwertViewModel).PrjNr <> sProjektNr _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Reparatur <> bReparatur _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Beginn <> dBeginn _
                       Or DirectCast(_selectedItems(i), ZeitwertViewModel).Ende <> dEnde _
                     Then
                        bIstZuordnungZulässig = False
                        Exit For
                    End If
                Next

                ' Unlike the grid routines, nothing is reset here when the check fails; the text
                ' boxes keep their earlier content while disabled.
                grdTätigkeit.IsEnabled = bIstZuordnungZulässig

                ' Exit Sub inside Try leaves the routine at once; the info text is not updated for
                ' an invalid selection.
                If Not bIstZuordnungZulässig Then
                    'Steuerelemente werden bei bIstZuordnungZulässig = False deaktiviert
                    Exit Sub
                End If

                Dim sPrjSuchbegriff As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).PrjSuchbegriff.Trim

                'sLBelegInfo für anzuzeigenden Beleginfo-String erstellen
                txbBuchungInfo.Text = "Projekt: " & sProjektNr & vbNewLine & sPrjSuchbegriff &
                                      vbNewLine & "Datum: " & dBeginn.ToString("dd.MM.yy") &
                                      vbNewLine & "Zeit: " & dBeginn.ToString("HH:mm") & "-" & dEnde.ToString("HH:mm")

                ' Both values come from the current item only, although several rows may be
                ' selected; Trim on a Nothing value throws and is reported by the Catch block.
                Dim _Tätigkeit As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).Tätigkeit.Trim
                Dim _Bemerkung As String = DirectCast(radgrdZeitwerte.SelectedItem, ZeitwertViewModel).Bemerkung.Trim

                txtTätigkeit.Text = _Tätigkeit
                txtBemerkung.Text = _Bemerkung
                ' Focus is set last, after the text boxes are filled, so the cursor lands in the
                ' activity field of an enabled panel.
                txtTätigkeit.Focus()

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


#End Region
End Class
