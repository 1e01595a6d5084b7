' Handles drops onto the staff schedule. A drop either moves an existing staff assignment to
' another employee or assigns a project dragged from the project grid to the employee under the
' drop slot. CanDrop first snaps the target slot to a fixed day shift, and Drop then reads that
' shift to set the morning and afternoon flags. Both paths edit positions in AppSettings.Projekte,
' save the project through ProjektData.SetDataProjekt and set MitarbeiterplanungHasChanges. After
' a completed drop, the shared UpdateAfterDragDrop event tells listeners to refresh.
Imports System.Windows
Imports System.Reflection
Imports Telerik.Windows.Controls
Imports System.Collections.Generic
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Linq
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports DataObjects
Imports PlanData

Public Class DragDropDataConverter
    Inherits ScheduleViewDragDropBehavior

    ''' <summary>
    ''' Shared, so subscribers hear about drops from every instance of the behavior. It is raised at
    ''' the end of Drop unless Drop returned early or failed.
    ''' </summary>
    Public Shared Event UpdateAfterDragDrop As EventHandler
    ''' <summary>
    ''' Shared flag set by each completed drop. This class only sets it and never resets it.
    ''' </summary>
    Public Shared Property MitarbeiterplanungHasChanges As Boolean = False

    ''' <summary>
    ''' Always allows the drop, but first rewrites the first destination slot in place. A slot
    ''' starting at, say, 13:30 becomes 08:00 of that day, and its end becomes 18:00. On an
    ''' exception the error is shown and the function falls through, returning False.
    ''' </summary>
    Public Overrides Function CanDrop(state As DragDropState) As Boolean
        Try
            If state.DestinationSlots.Count > 0 Then
                state.DestinationSlots(0).Start = New DateTime(DatePart(DateInterval.Year, state.DestinationSlots(0).Start), DatePart(DateInterval.Month, state.DestinationSlots(0).Start), DatePart(DateInterval.Day, state.DestinationSlots(0).Start), 8, 0, 0)
                state.DestinationSlots(0).End = (DateAdd(DateInterval.Hour, 10, state.DestinationSlots(0).Start))
            End If
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    Public Overrides Sub Drop(state As DragDropState)
        Try
            ' A non-null appointments source means an appointment already in the schedule is being
            ' moved. Otherwise the drag came from the project grid.
            If Not IsNothing(state.SourceAppointmentsSource) Then 'Drag and Drop in Mitarbeiterplanung

                Dim dest = state.DestinationSlots

                If dest.Count > 0 Then

                    Dim slot2 = dest(0)
                    ' Only drops onto an employee resource are handled. Any other resource leaves
                    ' the data unchanged but still raises UpdateAfterDragDrop.
                    If TypeOf slot2.Resources(0) Is MitarbeiterÜbersichtResource Then

                        Dim msname = slot2.Resources(0).ToString
                        Dim msname2 = slot2.Resources(0).ToString
                        Dim msnummer = DirectCast(slot2.Resources(0), MitarbeiterÜbersichtResource).Nummer

                        ' The dragged appointment's Url carries the GUID of the project position
                        ' it represents, and the project number is looked up from that GUID.
                        Dim slot = CType(slot2, DragDropSlot)
                        Dim term0 = CType(slot.Appointment, Appointment)
                        Dim dropprjnr = DataObjectProjektPosition.GetPrjNrFromGUID(term0.Url)

#Region "check if prj nr is already assigned to the mitarbeiter(to prevent doubles)"
                        ' Refuses the move when the target employee already has a position on this
                        ' project. The early Return skips both the change flag and
                        ' UpdateAfterDragDrop.
                        Dim ispjrnrassigned As Boolean = DataObjectProjektPosition.GetMitarbeiterProjektZuordnung(dropprjnr, msname)
                        If ispjrnrassigned = True Then
                            MessageBox.Show("Projekt: " + dropprjnr + " wurde bereits Mitarbeiter: " + msname + " zugeordnet.", "Prüfe Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If
#End Region

                        Dim IsFound As Boolean = False

                        ' Finds the position with the appointment's GUID across all loaded
                        ' projects, rewrites its employee name and number, saves that project and
                        ' stops at the first match.
                        For Each ItemProjekt In AppSettings.Projekte
                            For Each pos In ItemProjekt.ItemsSource
                                If pos.GUID = term0.Url Then

                                    pos.name = msname2
                                    pos.Nummer = msnummer
                                    If state.DestinationSlots.Count > 0 Then
                                        ' VM and NM follow the slot hours set by CanDrop. Start
                                        ' hour 8 gives VM True and end hour 18 gives NM True,
                                        ' while a slot left at 13:00 to 17:00 would clear both.
                                        pos.VM = IIf(DatePart(DateInterval.Hour, state.DestinationSlots(0).Start) = 8, True, False)
                                        pos.NM = IIf(DatePart(DateInterval.Hour, state.DestinationSlots(0).End) = 18, True, False)
                                    End If

                                    IsFound = True
                                    ProjektData.SetDataProjekt(ItemProjekt.PrjNr, ItemProjekt.Reparatur, AppSettings.SelectedDate, Nothing, Nothing, True)
                                    Exit For
                                End If
                            Next
                            If IsFound Then Exit For
                        Next

                        ' Set after the search whether or not a matching position was found.
                        MitarbeiterplanungHasChanges = True
                    End If
                End If

            Else 'Drag and Drop Projekt onto Mitarbeiter 
                If AppSettings.DragEventFromDataGridProjekt Then
                    ' The flag is cleared before anything else, so one grid drag is handled only
                    ' once, even if the checks below abort.
                    AppSettings.DragEventFromDataGridProjekt = False
                    If Not IsNothing(Main.DropProjekt) Then
                        Dim slot2 = TryCast(state.DestinationSlots.FirstOrDefault(), DragDropSlot)

                        If slot2.Resources.Count > 0 Then

                            Dim ms = slot2.Resources(0)

                            Dim PrjNr As String = Main.DropProjekt.PrjNr
                            Dim Reparatur As Boolean = Main.DropProjekt.Reparatur
                            Dim IsFound As Boolean = False

                            ' Projects are matched on both PrjNr and Reparatur, so the repair and
                            ' non-repair variants of one number are separate entries.
                            Dim ItemProjekt As DataObjectProjekt = AppSettings.Projekte.Find(Function(item) item.PrjNr = PrjNr And item.Reparatur = Reparatur)

                            If Not IsNothing(ItemProjekt) Then
                                For Each pos In ItemProjekt.ItemsSource
                                    ' Only employee-type positions count for the duplicate check,
                                    ' and they are compared by the resource's display name.
                                    If pos.Typ = Settings.PositionTyp.Mitarbeiter Then
                                        If pos.Name = ms.ToString Then
                                            MessageBox.Show("Projekt: " + PrjNr + " wurde bereits Mitarbeiter: " + ms.ToString + " zugeordnet.", "Prüfe Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                                            Return
                                        End If
                                    End If
                                Next

                                ' The new position gets a fresh GUID, both VM and NM set, zero
                                ' hours and the column headers from user settings.
                                ItemProjekt.ItemsSource.Add(New DataObjectProjektPosition With {
                                                                    .BL = False,
                                                                    .GUID = Guid.NewGuid.ToString,
                                                                    .IsBLTLVisible = True,
                                                                    .name = ms.ToString,
                                                                    .Nummer = (CType(ms, MitarbeiterÜbersichtResource)).Nummer,
                                                                    .NM = True,
                                                                    .PrjNr = PrjNr,
                                                                    .StdLohnart = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(True, False),
                                                                    .Stunden = 0,
                                                                    .TL = False,
                                                                    .Typ = Settings.PositionTyp.Mitarbeiter,
                                                                    .VM = True,
                                                                    .ColBez1 = My.Settings.ProjektColHeader1,
                                                                    .ColBez2 = My.Settings.ProjektColHeader2})

                                ProjektData.SetDataProjekt(PrjNr, ItemProjekt.Reparatur, AppSettings.SelectedDate, Nothing, Nothing, True)
                                IsFound = True
                            End If

                            If IsFound = False Then
                                ' When the project is not yet in the planned list, its record from
                                ' ProjektList is copied through MapFrom (public, instance,
                                ' declared-only members) into a new project. That new project's
                                ' only position is the new employee.
                                ItemProjekt = AppSettings.ProjektList.Find(Function(item) item.PrjNr = PrjNr And item.Reparatur = Reparatur)
                                Dim newitemsource = New List(Of DataObjectProjektPosition)
                                newitemsource.Add(New DataObjectProjektPosition With {
                                                  .BL = False,
                                                  .GUID = Guid.NewGuid.ToString,
                                                  .IsBLTLVisible = True,
                                                  .name = ms.ToString,
                                                  .Nummer = (CType(ms, MitarbeiterÜbersichtResource)).Nummer,
                                                  .NM = True,
                                                  .PrjNr = PrjNr,
                                                  .StdLohnart = DataObjects.DataObjectLohnart.GetNewLohnartenInstance(True, False),
                                                  .Stunden = 0,
                                                  .TL = False,
                                                  .Typ = Settings.PositionTyp.Mitarbeiter,
                                                    .VM = True,
                                                    .ColBez1 = My.Settings.ProjektColHeader1,
                                                  .ColBez2 = My.Settings.ProjektColHeader2})

                                Dim AddThisProjekt = New DataObjectProjekt
                                AddThisProjekt.MapFrom(ItemProjekt, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                                AddThisProjekt.ItemsSource = newitemsource

                                AppSettings.Projekte.Add(AddThisProjekt)
                                ProjektData.SetDataProjekt(ItemProjekt.PrjNr, ItemProjekt.Reparatur, AppSettings.SelectedDate, Nothing, Nothing, True)
                            End If
                            MitarbeiterplanungHasChanges = True
                            ' Clearing DropProjekt keeps a later drop from reusing the same
                            ' project.
                            Main.DropProjekt = Nothing
                        End If
                    End If
                End If
            End If
            RaiseEvent UpdateAfterDragDrop(Me, EventArgs.Empty)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
