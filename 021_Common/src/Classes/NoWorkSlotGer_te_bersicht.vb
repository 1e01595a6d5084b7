' Defines a schedule-view slot type whose Copy override returns an instance of this same subclass.
' The state of the base slot is carried over through CopyFrom.
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Windows
Imports Telerik.Windows.Controls

Namespace Classes
Public Class NoWorkSlotGeräteÜbersicht
    Inherits Telerik.Windows.Controls.ScheduleView.Slot

    Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
        MyBase.New(start, [end])
    End Sub

    Public Overrides Function Copy() As Slot
        Dim newSlot = New NoWorkSlotGeräteÜbersicht(Start, [End])
        newSlot.CopyFrom(Me)
        Return newSlot
    End Function


End Class
End Namespace
