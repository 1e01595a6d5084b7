' A schedule-view drag-drop behavior that snaps drops to whole days and then either moves an
' existing appointment or hands a dragged work order to listeners. Drop takes one of two paths
' depending on Main.DropDokuments: Nothing means an appointment inside the view is being moved,
' and a value means documents were dragged in from elsewhere. Results reach the rest of the
' program only through the two shared events, so every subscriber hears drops from any instance.
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView

Namespace Classes
Public Class DragDropDataConverter
    Inherits ScheduleViewDragDropBehavior

    ''' <summary>
    ''' Raised with the target day as a Date in the sender argument, not the behavior.
    ''' </summary>
    Public Shared Event UpdateAfterDragDrop As EventHandler
    ''' <summary>
    ''' Raised with the updated ArbAufTermin as sender after a successful save.
    ''' </summary>
    Public Shared Event RefreshAfterDragDrop As EventHandler

#Region "Methods"

    Public Overrides Function CanDrop(state As DragDropState) As Boolean
        Dim tAnzeigeName As String = String.Empty
        Try
            ' The first destination slot is widened to cover its whole day, so a drop at 14:30
            ' becomes 00:00 of that day to 00:00 of the next.
            If state.DestinationSlots.Count > 0 Then
                Dim tZeitPunkt As DateTime = state.DestinationSlots(0).Start
                state.DestinationSlots(0).Start = New Date(DatePart(DateInterval.Year, tZeitPunkt), DatePart(DateInterval.Month, tZeitPunkt), DatePart(DateInterval.Day, tZeitPunkt), 0, 0, 0)
                state.DestinationSlots(0).[End] = DateAdd(DateInterval.Day, 1, state.DestinationSlots(0).Start)

            End If
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "")
            ' Any exception is shown to the user and vetoes the drop.
            Return False
        End Try
    End Function

    Public Overrides Sub Drop(state As DragDropState)
        Dim tAnzeigeName As String = String.Empty
        Try
            Dim tArbeitsauftrag As Appointment
            Dim tSlot = TryCast(state.DestinationSlots.FirstOrDefault(), DragDropSlot)
            If Not IsNothing(tSlot) Then
                ' nur, wenn das Ziel eine Appointment-Textzelle ist 
                If tSlot.Resources.Count > 0 AndAlso TypeOf tSlot.Resources(tSlot.Resources.Count - 1) Is Resource Then
                    Dim tResource As Resource = CType(tSlot.Resources(tSlot.Resources.Count - 1), Resource)
                    If tResource.ResourceName = "Mitarbeiter" Then
                        CdMsgBox.ShowMsg("die Zuordnung ist in diesem Bereich (Mitarbeiter) nicht zulässig.", "prüfe Aktion...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                End If
            End If
            If IsNothing(Main.DropDokuments) Then
                ' verschieben eines Termin
                Dim tSlots = state.DestinationSlots
                ' The appointment being moved is found by matching its UniqueId against
                ' ArbAufTerminGUID in the cached AppData.Termine list.
                If tSlots.Count > 0 Then
                    Dim tPlanungsSlot As Slot = tSlots(0)
                    tArbeitsauftrag = CType(CType(tPlanungsSlot, DragDropSlot).Appointment, Appointment)
                    Dim tArbeitsauftragGUI As String = tArbeitsauftrag.UniqueId
                    Dim tTermin As ArbAufTermin = AppData.Termine.Find(Function(fc) fc.ArbAufTerminGUID = tArbeitsauftragGUI)
                    If Not IsNothing(tTermin) Then
                        Dim tAltDatumZeit = tTermin.DatumZeit
                        ' The in-memory entry is changed before saving, so a non-empty message
                        ' from Update is treated as failure and the old time is written back.
                        tTermin.DatumZeit = tPlanungsSlot.Start
                        Dim tMsg As String = String.Empty
                        Dim tRepo As ArbAufTerminRepository = New ArbAufTerminRepository(AppSettings.DataAccess)
                        tRepo.Update(tTermin, tMsg)

                        If Not String.IsNullOrEmpty(tMsg) Then
                            tTermin.DatumZeit = tAltDatumZeit
                            CdMsgBox.ShowMsg(tMsg, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                        Else
                            RaiseEvent RefreshAfterDragDrop(tTermin, EventArgs.Empty)
                        End If
                    End If
                End If

            Else
                If Not IsNothing(Main.DropDokuments) Then

                    tAnzeigeName = CType(Main.DropDokuments(0), ViewModels.ArbeitsauftragViewModel).AuftragKey
                    Dim tZielSlot As Slot = state.DestinationSlots.FirstOrDefault()
                    If Not IsNothing(tZielSlot) AndAlso tZielSlot.Resources.Count > 0 Then
                        ' The time of day is discarded, so listeners receive only the calendar
                        ' date of the target slot.
                        Dim tDatum As Date = New Date(DatePart(DateInterval.Year, tZielSlot.Start), DatePart(DateInterval.Month, tZielSlot.Start), DatePart(DateInterval.Day, tZielSlot.Start))
                        RaiseEvent UpdateAfterDragDrop(tDatum, EventArgs.Empty)
                        ' DropDokuments is cleared only when the drop succeeds on a slot with
                        ' resources; otherwise it stays set for the next drop.
                        Main.DropDokuments = Nothing

                    End If
                End If
            End If


        Catch ex As Exception
            ' Failures such as a failed cast of the slot or document are caught here and shown in
            ' a message box.
            CdMsgBox.ShowErr(ex, "")
        End Try
    End Sub

#End Region 'Methods

End Class
End Namespace
