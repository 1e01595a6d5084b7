' Converts drag data that carries Appointment objects into a ScheduleViewDragDropPayload, the only
' format it advertises, so the schedule view can accept them as a drop.
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.DragDrop.Behaviors

Public Class ScheduleViewToAppointmentConverter
    Inherits DataConverter

    Public Overrides Function GetConvertToFormats() As String()
        Return New String() {GetType(ScheduleViewDragDropPayload).FullName}
    End Function

    Public Overrides Function ConvertTo(data As Object, format As String) As Object
        If format = GetType(ScheduleViewDragDropPayload).FullName AndAlso DataObjectHelper.GetDataPresent(data, GetType(Appointment), False) Then
            Dim appointments = CType(DataObjectHelper.GetData(data, GetType(Appointment), False), IEnumerable)
            If appointments IsNot Nothing Then
                Return New ScheduleViewDragDropPayload(Nothing, appointments.OfType(Of IOccurrence)().ToList())
            End If
        End If

        ' Returns Nothing for any other format or when no appointments are present.
        Return Nothing
    End Function
End Class
