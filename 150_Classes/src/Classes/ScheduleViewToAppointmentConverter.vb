' Converts dragged Appointment data into a schedule-view drag payload, so appointments can be
' dropped onto a schedule view.
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.DragDrop.Behaviors

Namespace Classes
Public Class ScheduleViewToAppointmentConverter
    Inherits DataConverter

#Region "Methods"

    Public Overrides Function GetConvertToFormats() As String()
        ' Advertises only the payload type's full name, which ConvertTo checks for before
        ' converting.
        Return {GetType(ScheduleViewDragDropPayload).FullName}
    End Function

#End Region 'Methods

#Region "Methods"

    Public Overrides Function ConvertTo(data As Object, format As String) As Object

        Dim appointmentType As Type = GetType(Appointment)

        If format = GetType(ScheduleViewDragDropPayload).FullName AndAlso DataObjectHelper.GetDataPresent(data, appointmentType, False) Then
            Dim enumerable As IEnumerable = CType(DataObjectHelper.GetData(data, appointmentType, False), IEnumerable)

            If enumerable IsNot Nothing Then
                ' The payload is built with no source and a list holding only those items that
                ' implement IOccurrence. Any other format, or data without appointments, yields
                ' Nothing.
                Return New ScheduleViewDragDropPayload(Nothing, enumerable.OfType(Of IOccurrence)().ToList())
            End If
        End If

        Return Nothing
    End Function

#End Region 'Methods

End Class
End Namespace
