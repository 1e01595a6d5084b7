' A schedule-view drag-drop behavior that accepts dragged Appointment data directly as occurrences
' before falling back to the base conversion.
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.DragDrop.Behaviors


Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace Classes
Public Class CustomScheduleViewDragDropBehavior
    Inherits ScheduleViewDragDropBehavior

#Region "Methods"

    Public Overrides Function ConvertDraggedData(data As Object) As IEnumerable(Of IOccurrence)

        If DataObjectHelper.GetDataPresent(data, GetType(Appointment), False) Then
            Dim appointments = TryCast(DataObjectHelper.GetData(data, GetType(Appointment), True), IEnumerable)

            If appointments IsNot Nothing Then
                ' Only elements that implement IOccurrence are passed on; other items in the
                ' dragged collection are silently dropped.
                Return appointments.OfType(Of IOccurrence)()
            End If
        End If

        Return MyBase.ConvertDraggedData(data)
    End Function

#End Region 'Methods

End Class
End Namespace
