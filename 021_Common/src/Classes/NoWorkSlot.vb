' A Telerik ScheduleView slot whose Copy builds a new instance of this same type and copies the
' base state into it, so copies keep their type.
Imports Telerik.Windows.Controls.ScheduleView

Namespace Classes
Public Class NoWorkSlotGeräte
    Inherits Slot

    Public Sub New(start As DateTime, [end] As DateTime)
        MyBase.New(start, [end])
    End Sub

    Public Overrides Function Copy() As Slot
        Dim slotCopy As New NoWorkSlotGeräte(Start, [End])
        slotCopy.CopyFrom(Me)
        Return slotCopy
    End Function

End Class
End Namespace
