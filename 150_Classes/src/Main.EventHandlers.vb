' Handles the main window's events: a two-stage startup, dragging selected work orders out of the
' grid, editing staff assignments and start time of a planner appointment through a context menu,
' and applying list filters. Loaded runs the licence check and company choice and closes the
' window if either fails. ContentRendered then loads customer data, checks archive access, sets
' default filters, restores the stored view state and attaches handlers. The context-menu handlers
' find the stored appointment record by matching a GUID from
' radschedTerminPlaner.SelectedAppointment against Classes.AppData.Termine. Most handlers catch
' every exception and show it through CdMsgBox.ShowErr instead of letting it escape.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Data

Imports Common.VB.ViewModels
Imports Telerik.Windows.DragDrop
Imports System.Windows.Interop
Imports Telerik.Windows.DragDrop.Behaviors
Imports System.Collections.ObjectModel
Imports System.Windows.Threading

Imports System.Transactions
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports CommonPlanBZP.Classes
Imports Geocoding
Imports Telerik.Windows.Controls.Data

Partial Public Class Main
    Inherits Window
    Implements IViewStateManagerClient

#Region "Declarations"


#End Region

#Region "Events"

    ''' <summary>
    ''' Passes the clicked image's Tag text to ShowArbAufPdfDokument. A null Tag makes ToString
    ''' throw, and the Catch shows that as an error.
    ''' </summary>
    Private Sub Evt_imgArbeitsauftrage_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Try
            If TypeOf sender Is Image Then
                Dim strSource As String = CType(sender, Image).Tag.ToString
                ShowArbAufPdfDokument(strSource)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unsubscribes before clearing the field, so the closed window no longer refers to this
    ''' handler. It then re-enables the map menu item so a new map window can be opened.
    ''' </summary>
    Private Sub Evt_KarteWnd_Closed(sender As Object, e As EventArgs)
        Try
            RemoveHandler _KarteWnd.Closed, AddressOf Evt_KarteWnd_Closed
            _KarteWnd = Nothing
            Me.radmnuitmMap.IsEnabled = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub


#End Region

#Region "Window-Events"

    ''' <summary>
    ''' Stores the view state on every close. Because e.Cancel is never set, a failing store only
    ''' shows an error and does not stop the window from closing.
    ''' </summary>
    Private Sub Evt_Main_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            VSM.StoreViewState(Me)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the second startup stage. Each failed check ends the application, and the filter
    ''' defaults are set before RestoreViewState runs. The Finally block resets the wait cursor and
    ''' the info text whether startup succeeds or fails.
    ''' </summary>
    Private Sub Evt_Main_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = Cursors.Wait

            Dim crep As New VelvelorTransmitRepository(Classes.AppSettings.DataAccess)
            Dim strErr As String = ""
            ' Get reports failure through strErr rather than by throwing, so the message is
            ' checked before the result is used.
            Dim winTransmit As VelvelorTransmit = crep.Get(strErr)
            If Not String.IsNullOrEmpty(strErr) Then
                Dim strTag As String = "Fehler beim Einlesen der Contoso-Kundendaten"
                CdMsgBox.ShowMsg(strTag, "Fehlermeldung", strTag & vbCrLf & vbCrLf & strErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                System.Windows.Application.Current.Shutdown()
                ' Exit Sub is required because Shutdown does not stop the rest of this method from
                ' running.
                Exit Sub
            End If
            ' A missing record or an empty Kunde is treated as having no customer number, and the
            ' application shuts down.
            If IsNothing(winTransmit) OrElse String.IsNullOrEmpty(winTransmit.Kunde) Then
                MessageBox.Show(Me, "Sie haben keine Berechtigung das Programm zu starten, bitte führen Sie das Setup aus" & vbCrLf & "oder wenden Sie sich an den Contoso-Support", "KundenNr nicht vorhanden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If

            If Not GetAccessWinArchivDMS() Then
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If

            CheckStatus()

            ' The defaults are every entry in Classes.AppData.Auswahl, only the status
            ' "ungeplant", and all Rubriken selected through the view model.
            Dim lstAuswahlArbAufBesBericht As List(Of String) = Classes.AppData.Auswahl
            SetAuswahlDokuFilter(lstAuswahlArbAufBesBericht)

            Dim lstBearbStatus As New List(Of String) From {"ungeplant"}
            SetBearbStatusFilter(lstBearbStatus)

            RefreshRubrikList()
            _RubrikSelectionVM.SelectAllItems()
            SetRubrikFilter(_RubrikSelectionVM.SelectedRubrikenGUIDs)

            VSM.RestoreViewState(Me)

            Me.Refresh()

            AddRemoveEventHandler(False)
            AddRemoveEventHandler(True)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            ' Calling SetInfoText without an argument replaces the loading message set in
            ' Evt_Main_Loaded.
            SetInfoText()
            Me.Cursor = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Runs the first startup stage. The window closes if the licence check or the company choice
    ''' fails, and CheckDbLayout runs only after both pass. An exception here also closes the window
    ''' once the error has been shown.
    ''' </summary>
    Private Sub Evt_Main_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try
            If Not LizenzPrüfung() Then
                Me.Close()
                Exit Sub
            End If

            If Not FirmenAuswahl() Then
                Me.Close()
                Exit Sub
            End If

            CheckDbLayout()
            SetInfoText(" bitte etwas Geduld, lade Arbeitsaufträge...")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Me.Close()
        End Try
    End Sub

#End Region

#Region "Drag-Drop"

    Public Sub Evt_OnDragCompleted(sender As Object, args As DragDropCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Puts the DataContext of the element under the pointer into the payload under the key
    ''' "DragData", which Evt_OnDrop reads back.
    ''' </summary>
    Private Sub Evt_OnDragInitialize(sender As Object, args As DragInitializeEventArgs)
        Try

            args.AllowedEffects = DragDropEffects.All
            Dim payload As IDragPayload = DragDropPayloadManager.GeneratePayload(Nothing)
            payload.SetData("DragData", CType(args.OriginalSource, FrameworkElement).DataContext)

            'die Items abgreifen um die markierten Items zu ziehen
            Dim lstSelectedItems As ObservableCollection(Of Object) = radgrdArbeitsauftraege.SelectedItems
            Dim strDragDokumente As String = String.Empty
            ' Each selected item is cast to ArbeitsauftragViewModel, so an item of another type
            ' throws and the Catch shows the error. The ?. operator makes a missing Dokument add
            ' empty keywords. For example, two selected orders give two blocks, each holding the
            ' order key, its keywords and a dashed separator line.
            For Each arbAuf As ViewModels.ArbeitsauftragViewModel In lstSelectedItems
                strDragDokumente &= arbAuf.AuftragKey & vbCrLf & arbAuf.Dokument?.Schlagworte & vbCrLf &
                    "-------------------------" & vbCrLf
            Next


            args.Data = payload
            args.DragVisual = New ContentControl() With {.Content = args.Data, .ContentTemplate = (TryCast(grdAuswahlAuftraege.Resources("TemplateDragObject"), DataTemplate))}
            args.DragVisual = New ContentControl With {.Content = strDragDokumente, .ContentTemplate = (TryCast(grdAuswahlAuftraege.Resources("TemplateDragObject"), DataTemplate))}
            args.AllowedEffects = DragDropEffects.All

            ' Keeps the selected items in DropDokuments so they can be reached after the drag has
            ' started.
            DropDokuments = lstSelectedItems

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_OnDrop(sender As Object, args As Telerik.Windows.DragDrop.DragEventArgs)
        Try
            ' Marks the drop as handled so it does not travel further, then reads the "DragData"
            ' entry set in Evt_OnDragInitialize.
            args.Handled = True
            Dim vm As Object = DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the hand cursor for the whole drag. Handled is set so the default cursor feedback does
    ''' not replace it.
    ''' </summary>
    Private Sub Evt_OnGiveFeedback(sender As Object, args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
        args.SetCursor(Cursors.Hand)
        args.Handled = True
    End Sub

#End Region

#Region "Auswahl Auftrag|Dokument"

    ''' <summary>
    ''' Selecting all items does not apply the filter yet. The filter is applied only when the panel
    ''' collapses.
    ''' </summary>
    Private Sub Evt_radbtnAuswahlArbAufBesBerichtAlleAuswaehlen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAuswahlArbAufBesBerichtAlleAuswaehlen.Click
        Try
            Me.lstAuswahlArbAufBesBericht.SelectAll()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radbtnBearbStatusAlleAuswaehlen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnBearbStatusAlleAuswaehlen.Click
        Try
            Me.lstBearbStatus.SelectAll()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Collapsing the panel fires its Collapsed handler, which applies the chosen documents as a
    ''' filter and refreshes the grid.
    ''' </summary>
    Private Sub Evt_radbtnAuswahlArbAufBesBerichtUebernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAuswahlArbAufBesBerichtUebernehmen.Click
        Try
            Me.radexpAuswahlArbAufBesBericht.CollapseAll()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radbtnBearbStatusUebernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnBearbStatusUebernehmen.Click
        Try
            Me.radexpBearbStatus.CollapseAll()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "RadScheduleView"

    ''' <summary>
    ''' Saves the staff assignment for the selected appointment when the menu is closed with a
    ''' button other than radbtnMitarbeiterZuordnungCancel. Only rows flagged IsChanged are
    ''' processed. Here the stored record is found by the appointment's UniqueId, while the
    ''' start-time handlers match on Url.
    ''' </summary>
    Private Sub Evt_radbtnMitarbeiterZuordnungClose_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.radctmElements.IsOpen = False
            If TypeOf sender Is RadButton Then
                If CType(sender, RadButton).Name = "radbtnMitarbeiterZuordnungCancel" Then Exit Sub
            End If

            If IsNothing(Me.radschedTerminPlaner.SelectedAppointment) Then Exit Sub

            Dim lst As List(Of Classes.MitarbeiterSelection) = CType(radgrdMitarbeiterZuordnung.ItemsSource, List(Of Classes.MitarbeiterSelection))
            Dim lstChanged As List(Of Classes.MitarbeiterSelection) = lst.FindAll(Function(f) f.IsChanged)
            If lstChanged.Count <= 0 Then Exit Sub

            Dim termin As Appointment = CType(radschedTerminPlaner.SelectedAppointment, Appointment)

            ' Keeps only the date part, so the query below covers exactly that day. For example, a
            ' start at 14:30 becomes midnight of the same day.
            Dim termDate As New DateTime(DatePart(DateInterval.Year, termin.Start), DatePart(DateInterval.Month, termin.Start), DatePart(DateInterval.Day, termin.Start))

            Dim termGUID As String = termin.UniqueId
            Dim selectedTermin As Common.VB.Data.Entities.ArbAufTermin = Classes.AppData.Termine.Find(Function(f) f.ArbAufTerminGUID = termGUID)
            If IsNothing(selectedTermin) Then Exit Sub

            Dim strPrjNr As String = String.Empty
            Dim blnIsRepa As Boolean = False
            Dim strAuftragNr As String = String.Empty
            ' The three variables are passed to GetAuftragFromAppointment and are then used as the
            ' project number, the repair flag and the order number.
            GetAuftragFromAppointment(strPrjNr, blnIsRepa, strAuftragNr)
            Dim strErr As String = String.Empty


            Dim lstP As List(Of CommonPlanBZP.DataObjects.DataObjectProjektPlanBZP) = PlanBZPData.GetDataProjektPlanBZP(strErr, True, strPrjNr, blnIsRepa)
            ' If no plan project exists yet, a project record is inserted first. Its search term
            ' is "R" for a repair or "P" otherwise, followed by the number, so repair project 1234
            ' is looked up as "R1234". The first match is used; if none is found, a minimal item
            ' holding only the number and the repair flag is built. A non-blank order number
            ' replaces the search term before the insert.
            If lstP.Count = 0 Then
                Dim strPrjSuchBegriff As String = (If(blnIsRepa, "R", "P")) & strPrjNr
                Dim lstPWin As List(Of CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor) = PlanBZPData.GetDataProjektAuswahlVelveLor(blnIsRepa, strErr, strPrjSuchBegriff)
                If Not String.IsNullOrEmpty(strErr) Then
                    Throw New Exception($"Fehler beim Lesen des Velvelor-Projekts aus der Datenbank (Projekt-Nr.: {strPrjNr})", New Exception(strErr))
                End If
                Dim itm As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor =
                    If(lstPWin Is Nothing, Nothing, lstPWin.FirstOrDefault)
                If IsNothing(itm) Then
                    itm = New CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor With {.PrjNr = strPrjNr, .Reparatur = blnIsRepa}
                End If
                If Not String.IsNullOrWhiteSpace(strAuftragNr) Then
                    itm.PrjSuchbegriff = strAuftragNr
                End If
                PlanBZPData.InsertProjektVelveLor(itm)
            End If

            Dim prep As New PlanProjektdatenRepository(Classes.AppSettings.DataAccess)

            strErr = String.Empty

            ' For each changed employee, that employee's existing type-0 entry for the day is
            ' deleted first, and a new entry is inserted only if the row is still selected. So
            ' deselecting a row only deletes, and changing the flags replaces the entry instead of
            ' updating it. If the delete fails, Continue For skips the insert for that employee.
            For Each itmChanged As Classes.MitarbeiterSelection In lstChanged
                Dim nummer As Long = itmChanged.Mitarbeiter.Nummer
                strErr = String.Empty
                Dim lstData As List(Of Common.VB.Data.Entities.PlanProjektdaten) =
                    prep.GetListByPrjNrTypZeitraum(strPrjNr, blnIsRepa,
                                                 0, termDate, termDate, strErr)
                If lstData.Count > 0 Then
                    Dim itm As Common.VB.Data.Entities.PlanProjektdaten = lstData.Find(Function(f) f.Nummer = nummer)
                    If Not IsNothing(itm) Then
                        prep.Delete(itm.GUID, strErr)
                        If Not String.IsNullOrEmpty(strErr) Then
                            CdMsgBox.ShowMsg(strErr, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
                            Continue For
                        End If
                    End If
                End If
                If itmChanged.IsSelected Then
                    If itmChanged.VM AndAlso itmChanged.NM Then

                    ElseIf itmChanged.VM AndAlso Not itmChanged.NM Then

                    ElseIf Not itmChanged.VM AndAlso itmChanged.NM Then

                    End If
                    strErr = String.Empty
                    ' The new entry gets a fresh GUID, takes the VM and NM values from the row,
                    ' and uses Typ "0", which matches the type used in the query above.
                    Dim dp As New PlanProjektdaten With
                        {.GUID = Guid.NewGuid.ToString, .PrjNr = strPrjNr, .Datum = termDate, .FM_Index = 0,
                         .Nummer = itmChanged.Mitarbeiter.Nummer, .Dauer = 3, .BL = False, .TL = False,
                         .VM = itmChanged.VM, .NM = itmChanged.NM, .Typ = 0.ToString, .BZPGUID = String.Empty, .Reparatur = blnIsRepa}
                    prep.Insert(dp, strErr)
                    ' An insert error is shown, but the loop goes on with the remaining employees.
                    If Not String.IsNullOrEmpty(strErr) Then
                        CdMsgBox.ShowMsg(strErr, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
                    End If
                End If

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the picker's time into the stored record, keeping its date and setting the seconds to
    ''' zero. For example, a record at 08:00 with 09:45 picked becomes 09:45:00 on the same day. The
    ''' record is found through the appointment's Url.
    ''' </summary>
    Private Sub Evt_radbtnPrjBeginnClose_Click(sender As Object, e As RoutedEventArgs)
        Try

            If IsNothing(Me.radschedTerminPlaner.SelectedAppointment) Then Exit Sub

            Dim selectedAppointment As Appointment = CType(Me.radschedTerminPlaner.SelectedAppointment, Appointment)
            Dim termGUID As String = selectedAppointment.Url
            Dim selectedTermin As Common.VB.Data.Entities.ArbAufTermin = Classes.AppData.Termine.Find(Function(f) f.ArbAufTerminGUID = termGUID)
            If Not IsNothing(selectedTermin) Then
                Dim t As TimeSpan = Me.raddtpPrjBeginn.SelectedTime.Value
                selectedTermin.DatumZeit = New DateTime(DatePart(DateInterval.Year, selectedTermin.DatumZeit), DatePart(DateInterval.Month, selectedTermin.DatumZeit), DatePart(DateInterval.Day, selectedTermin.DatumZeit), t.Hours, t.Minutes, 0)
                Dim strErr As String = String.Empty
                Dim trep As New ArbAufTerminRepository(Classes.AppSettings.DataAccess)
                trep.Update(selectedTermin, strErr)
                If Not String.IsNullOrEmpty(strErr) Then
                    CdMsgBox.ShowMsg(strErr, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                End If
            End If

            Me.radctmElements.IsOpen = False

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub


    ''' <summary>
    ''' The button's Tag holds the employee number as text and is matched against Nummer.ToString.
    ''' The button's Name decides which of the VM and NM flags is toggled.
    ''' </summary>
    Private Sub Evt_radbtnVMNM_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is RadButton Then
                Dim vmNm As String = CType(sender, RadButton).Tag.ToString

                Dim grd As List(Of Classes.MitarbeiterSelection) = CType(radgrdMitarbeiterZuordnung.ItemsSource, List(Of Classes.MitarbeiterSelection))
                Dim item As Classes.MitarbeiterSelection = grd.Find(Function(f) f.Mitarbeiter.Nummer.ToString = vmNm)
                If Not IsNothing(item) Then
                    ' Rows where wage values are already booked cannot be changed, so the method
                    ' leaves before anything is toggled or marked.
                    If item.LohnwerteNaKa Then
                        CdMsgBox.ShowMsg("Es sind keine Korrekturen zulässig, da Lohnwerte verbucht wurden (Nachkalkulation).", "Info...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                        Exit Sub
                    End If
                    If CType(sender, RadButton).Name = "radbtnVM" Then
                        item.VM = Not item.VM
                    ElseIf CType(sender, RadButton).Name = "radbtnNM" Then
                        item.NM = Not item.NM
                    End If
                    ' Clearing both flags deselects the row. For example, with only VM set,
                    ' pressing radbtnVM clears it, the row is deselected, and saving will only
                    ' delete the old entry.
                    If Not item.VM AndAlso Not item.NM Then
                        item.IsSelected = False
                    End If
                End If

                ' IsChanged is what makes Evt_radbtnMitarbeiterZuordnungClose_Click include this
                ' row when saving.
                item.IsChanged = True

            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Setting Handled stops the context menu from opening. That happens when no appointment is
    ''' selected or when the selected appointment has a resource named "Mitarbeiter". An appointment
    ''' whose Resources is Nothing opens the menu normally.
    ''' </summary>
    Private Sub Evt_radctmElements_Opening(sender As Object, e As RadRoutedEventArgs) Handles radctmElements.Opening
        Try
            If IsNothing(Me.radschedTerminPlaner.SelectedAppointment) Then
                e.Handled = True
                Exit Sub
            End If

            Dim selectedAppointment As Appointment = CType(Me.radschedTerminPlaner.SelectedAppointment, Appointment)
            If IsNothing(selectedAppointment.Resources) Then Exit Sub
            If selectedAppointment.Resources.Any(Function(r) r.ResourceName = "Mitarbeiter") Then
                e.Handled = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the stored record's hour and minute into the picker, dropping the seconds. The record
    ''' is found through the appointment's Url, the same way Evt_radbtnPrjBeginnClose_Click finds it
    ''' when saving.
    ''' </summary>
    Private Sub Evt_raddtpPrjBeginn_Loaded(sender As Object, e As RoutedEventArgs) Handles raddtpPrjBeginn.Loaded
        Try
            If TypeOf sender Is RadDateTimePicker Then
                Dim selectedAppointment As Appointment = CType(Me.radschedTerminPlaner.SelectedAppointment, Appointment)
                If IsNothing(selectedAppointment) Then Exit Sub
                Dim termGUID As String = selectedAppointment.Url
                Dim selectedTermin As Common.VB.Data.Entities.ArbAufTermin = Classes.AppData.Termine.Find(Function(f) f.ArbAufTerminGUID = termGUID)
                If Not IsNothing(selectedTermin) Then
                    Dim t As TimeSpan = New TimeSpan(DatePart(DateInterval.Hour, selectedTermin.DatumZeit), DatePart(DateInterval.Minute, selectedTermin.DatumZeit), 0)
                    Me.raddtpPrjBeginn.SelectedTime = t
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub


#End Region

#Region "RadPanelBar"

    ''' <summary>
    ''' Turns the checked items into the list of their DataObject strings, passes it as the document
    ''' filter and refreshes the grid. If nothing is checked, an empty list is passed.
    ''' </summary>
    Private Sub Evt_radexpAuswahlArbAufBesBericht_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpAuswahlArbAufBesBericht.Collapsed
        Try
            Dim lst As List(Of Classes.CheckableListItem(Of String)) = Me.lstAuswahlArbAufBesBericht.SelectedItems.OfType(Of Classes.CheckableListItem(Of String))().ToList()
            Dim lstNew As List(Of String) = lst.Select(Function(x) x.DataObject).ToList()
            SetAuswahlDokuFilter(lstNew)
            RefreshArbAufGridView()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the checked processing states in the same way as the document filter, then refreshes
    ''' the grid.
    ''' </summary>
    Private Sub Evt_radexpBearbStatus_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpBearbStatus.Collapsed
        Try
            Dim lst As List(Of Classes.CheckableListItem(Of String)) = Me.lstBearbStatus.SelectedItems.OfType(Of Classes.CheckableListItem(Of String))().ToList()
            Dim lstNew As List(Of String) = lst.Select(Function(x) x.DataObject).ToList()
            SetBearbStatusFilter(lstNew)
            RefreshArbAufGridView()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Rubrik filter is taken from the view model's selected GUIDs, not from a list box, and is
    ''' then applied to the grid.
    ''' </summary>
    Private Sub Evt_radexpRubrik_Collapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpRubrik.Collapsed
        Try
            SetRubrikFilter(_RubrikSelectionVM.SelectedRubrikenGUIDs)
            RefreshArbAufGridView()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region


End Class
