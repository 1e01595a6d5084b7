' Lets the schedule view accept a drag whose data carries Appointment objects by turning them into
' occurrences; any other data goes to the standard behavior.
Imports Telerik.Windows.Controls
Imports System.Collections.Generic
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Linq
Imports Telerik.Windows.DragDrop.Behaviors
Imports System.Collections
Imports Telerik.Windows.Data

Public Class CustomScheduleViewDragDropBehavior
    Inherits ScheduleViewDragDropBehavior

    Public Overrides Function ConvertDraggedData(data As Object) As IEnumerable(Of IOccurrence)
        If DataObjectHelper.GetDataPresent(data, GetType(Appointment), False) Then
            ' Data is fetched with automatic conversion enabled, though the presence check above
            ' ran without it. OfType skips any item that is not an IOccurrence.
            Dim appointmentsFromRadScheduleView = TryCast(DataObjectHelper.GetData(data, GetType(Appointment), True), System.Collections.IEnumerable)
            If appointmentsFromRadScheduleView IsNot Nothing Then
                Return appointmentsFromRadScheduleView.OfType(Of IOccurrence)()
            End If
        End If

        Return MyBase.ConvertDraggedData(data)
    End Function
End Class
