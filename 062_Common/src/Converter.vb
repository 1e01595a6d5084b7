' Handles drag and drop in a Telerik schedule view whose rows are KolonneÜbersichtResource columns
' and whose appointments are matched to Bauphase entries by URL. DragDropDataConverter.CanDrop
' snaps the target to a whole day and refuses the drop if wage values are already booked. Drop
' then either moves an existing appointment or places a project dragged from the project data
' grid. It reports the result through the shared UpdateAfterDragDrop event as a pipe-separated
' string. The other two classes turn dragged data that carries Appointment objects into
' IOccurrence lists.
Imports System.Linq
Imports Telerik.Windows.DragDrop.Behaviors
Imports Telerik.Windows.Controls.ScheduleView
Imports CommonPlanBZP.DataObjects
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls


Public Class DragDropDataConverter
    Inherits ScheduleViewDragDropBehavior

    ''' <summary>
    ''' Shared, so one handler list serves every instance. Handlers get
    ''' "kind|dd.MM.yyyy|KO_Index|PrjNr|Suchbegriff|R or P" as the sender, with kind 2 for a move
    ''' and 1 for a grid drop.
    ''' </summary>
    Public Shared Event UpdateAfterDragDrop As EventHandler

    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides Function CanDrop(state As Telerik.Windows.Controls.DragDropState) As Boolean
        Dim strMsg As String = String.Empty
        Try

            ' Widens the first target slot to its whole day: a drop at 14:30 becomes midnight to
            ' midnight of the next day. With no slot the drop is refused.
            If state.DestinationSlots.Count > 0 Then
                state.DestinationSlots(0).Start = New Date(DatePart(DateInterval.Year, state.DestinationSlots(0).Start), DatePart(DateInterval.Month, state.DestinationSlots(0).Start), DatePart(DateInterval.Day, state.DestinationSlots(0).Start), 0, 0, 0)
                state.DestinationSlots(0).[End] = DateAdd(DateInterval.Day, 1, state.DestinationSlots(0).Start)
            Else
                Return False
            End If

            ' The dragged appointment's Url links it to its Bauphase. If none matches, the drop is
            ' allowed without the wage check.
            Dim objApp As Appointment = CType(CType(state.DestinationSlots(0), Telerik.Windows.Controls.ScheduleView.DragDropSlot).Appointment, Appointment)
            Dim objBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(fc) fc.URL = objApp.Url)

            If IsNothing(objBauphase) = False Then

                If state.DestinationSlots.Count > 0 Then

                    ' The window checked runs from the phase start to its computed end, which
                    ' depends on Dauer and SamstagArbeit.
                    Dim dteDueVon As Date = DateTimeFunctions.DateBauphaseEnde(objBauphase.Beginn, objBauphase.Dauer, objBauphase.SamstagArbeit)
                    Dim dteLM As Date = Today

                    Dim intKS As Integer


                    ' A positive count means wage values already exist for this project and
                    ' period, so the user is told and the drop is refused. Zero or less falls
                    ' through to True.
                    Select Case BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(objBauphase.PrjNr, objBauphase.Reparatur, objBauphase.Beginn, dteDueVon, dteLM, intKS)
                        Case Is > 0
                            strMsg = "Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & objBauphase.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbNewLine &
                                        "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden."
                            Dim dlgParams As New DialogParameters
                            dlgParams.Content = New System.Windows.Controls.TextBlock() With {.Text = strMsg, .TextWrapping = System.Windows.TextWrapping.Wrap, .Width = 300}
                            dlgParams.Header = "Prüfe Lohnwerte aus der Nachkalkulation"
                            RadWindow.Alert(dlgParams)
                            Return False
                    End Select
                End If
            End If

            Return True

        Catch ex As Exception
            ' The function then ends without Return, which in VB yields False, so any error
            ' refuses the drop.
            CdMsgBox.ShowErr(ex)
        End Try
    End Function


    Public Overrides Sub Drop(state As DragDropState)
        Try
            ' A source collection means an appointment inside the view is being moved. Without
            ' one, the drag came from the project data grid.
            If IsNothing(state.SourceAppointmentsSource) = False Then

                Dim destSlots As IEnumerable(Of Slot) = state.DestinationSlots
                Dim sl As Slot = destSlots.ElementAt(0)
                If destSlots.Count > 0 Then

                    Dim objApp As Appointment = CType(CType(destSlots(0), Telerik.Windows.Controls.ScheduleView.DragDropSlot).Appointment, Appointment)
                    Dim objBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(fc) fc.URL = objApp.Url)

                    If IsNothing(objBauphase) = False Then
                        ' Only the date is kept, matching the whole-day slots set in CanDrop.
                        objBauphase.Beginn = New Date(DatePart(DateInterval.Year, sl.Start), DatePart(DateInterval.Month, sl.Start), DatePart(DateInterval.Day, sl.Start))

                        Dim strRep As String = IIf(objBauphase.Reparatur, "R", "P")
                        Dim newObject As KolonneÜbersichtResource

                        If (TryCast(sl.Resources(0), KolonneÜbersichtResource)) IsNot Nothing Then
                            newObject = (TryCast(sl.Resources(0), KolonneÜbersichtResource))
                            ' Index 0 is not a column, so this drop is rejected.
                            If newObject.KO_Index = 0 Then
                                System.Windows.MessageBox.Show("Diese Aktion ist nur bei Kolonnen gültig.", "prüfe Aktion...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                                Return
                            End If

                            ' Staff is rebuilt only when the column changes. A drop on the same
                            ' column changes just the start date.
                            If Not objBauphase.KO_Index = newObject.KO_Index Then       'Ziel vom Drop gleich Ursprung ?

                                Dim List As List(Of DataObjects.KolonneMitarbeiter)

                                List = AppSettings.KolonnenMitarbeiter.FindAll(Function(fc) fc.KO_Index = newObject.KO_Index)

                                With objBauphase
                                    .KO_Index = newObject.KO_Index
                                    .MitarbeiterAnzahl = List.Count

                                    Dim strNachkMitarbeiter As String = String.Empty
                                    For Each ma As DataObjects.KolonneMitarbeiter In List
                                        strNachkMitarbeiter &= ma.Nummer + ";"
                                    Next
                                    ' Joins the numbers with semicolons and drops the last one, so
                                    ' 12 and 34 give "12;34". An empty column gives "" and a count
                                    ' of 0.
                                    If strNachkMitarbeiter.EndsWith(";") = True Then strNachkMitarbeiter = strNachkMitarbeiter.Substring(0, strNachkMitarbeiter.Length - 1)
                                    .MitarbeiterNachkalk = strNachkMitarbeiter
                                End With
                            End If
                        End If

                        ' Kind 2, with an empty search term.
                        RaiseEvent UpdateAfterDragDrop(2.ToString & "|" & objBauphase.Beginn.ToString("dd.MM.yyyy") & "|" & objBauphase.KO_Index.ToString & "|" & objBauphase.PrjNr & "|" & String.Empty & "|" & strRep, EventArgs.Empty)
                    End If
                End If


            Else
                'Drop von Datagrid Projekt
                If AppSettings.DropEventFromDataGridProjekt = True Then
                    ' Cleared first so one grid drag places at most one project, even when the
                    ' code below returns early.
                    AppSettings.DropEventFromDataGridProjekt = False

                    If IsNothing(Kolonnenplanung.DropProjekt) = False Then


                        Dim strPrj As String = Kolonnenplanung.DropProjekt.PrjNr
                        Dim strSuchBegriff As String = Kolonnenplanung.DropProjekt.Suchbegriff
                        Dim strReparatur As Boolean = Kolonnenplanung.DropProjekt.Reparatur
                        Dim sl As Telerik.Windows.Controls.ScheduleView.DragDropSlot = TryCast(state.DestinationSlots.FirstOrDefault, Telerik.Windows.Controls.ScheduleView.DragDropSlot)

                        If sl.Resources.Count > 0 Then

                            Dim dteStart As Date = New Date(DatePart(DateInterval.Year, sl.Start), DatePart(DateInterval.Month, sl.Start), DatePart(DateInterval.Day, sl.Start))
                            Dim ResourceObject As Object = sl.Resources(0)
                            Dim KoÜbResObject As KolonneÜbersichtResource

                            ' CType throws for any other resource type, and the Catch below
                            ' reports it.
                            KoÜbResObject = CType(ResourceObject, KolonneÜbersichtResource)

                            ' Index 0 is the bottom row, which shows plans made in the standard
                            ' view, so grid projects may only go onto real columns.
                            If KoÜbResObject.KO_Index = 0 Then
                                System.Windows.MessageBox.Show("In dieser Ansicht sind nur Projektzuordnungen für Kolonnen möglich." & vbNewLine &
                                "In der untersten Zeile (" & KoÜbResObject.DisplayName & ") werden Planungen angezeigt die über die Standardansicht vorgenommen wurden.", "Info Kolonnenplanung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                                Return
                            End If

                            Dim strRep As String = IIf(strReparatur, "R", "P")

                            RaiseEvent UpdateAfterDragDrop(1.ToString & "|" & dteStart.ToString("dd.MM.yyyy") & "|" & KoÜbResObject.KO_Index.ToString & "|" & strPrj & "|" & strSuchBegriff & "|" & strRep, EventArgs.Empty)
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub


    Private Function GetMitarbeiterKolonne() As List(Of DataObjects.Mitarbeiter)
    End Function


    Public Shared Property KolonnenplanungHasChanges As Boolean

End Class


''' <summary>
''' Offers one target format, ScheduleViewDragDropPayload, built from dragged Appointment data.
''' </summary>
Public Class ScheduleViewToAppointmentConverter
    Inherits DataConverter

    Public Overrides Function GetConvertToFormats() As String()
        Return New String() {GetType(ScheduleViewDragDropPayload).FullName}
    End Function
    Public Overrides Function ConvertTo(data As Object, format As String) As Object

        ' Both the format and Appointment data, looked up without auto-conversion, are required.
        ' Otherwise Nothing means no conversion.
        If format = GetType(ScheduleViewDragDropPayload).FullName AndAlso
       DataObjectHelper.GetDataPresent(data, GetType(Appointment), False) Then

            Dim appList As IEnumerable = CType(DataObjectHelper.GetData(data, GetType(Appointment), False), System.Collections.IEnumerable)

            If appList IsNot Nothing Then
                ' Keeps only IOccurrence elements and passes no source collection.
                Return New ScheduleViewDragDropPayload(Nothing, appList.OfType(Of IOccurrence)().ToList())
            End If
        End If
        Return Nothing

    End Function

End Class


Public Class CustomScheduleViewDragDropBehavior
    Inherits ScheduleViewDragDropBehavior


    ''' <summary>
    ''' Returns the IOccurrence elements of dragged Appointment data, here fetched with
    ''' auto-conversion. If there is no such entry, or it is not enumerable, the base behavior
    ''' converts the data.
    ''' </summary>
    Public Overrides Function ConvertDraggedData(data As Object) As System.Collections.Generic.IEnumerable(Of IOccurrence)

        If DataObjectHelper.GetDataPresent(data, GetType(Appointment), False) Then

            Dim payload As System.Collections.IEnumerable = TryCast(DataObjectHelper.GetData(data, GetType(Appointment), True), System.Collections.IEnumerable)

            If payload IsNot Nothing Then
                Return payload.OfType(Of IOccurrence)()
            End If
        End If
        Return MyBase.ConvertDraggedData(data)

    End Function

End Class
