' Slot subclass whose Copy returns a new NoWorkSlot with the same start and end, then copies
' remaining state via CopyFrom.
Imports Telerik.Windows.Controls.ScheduleView

Namespace Classes

Public Class NoWorkSlot
    Inherits Slot
    Public Sub New(start As DateTime, [end] As DateTime)
        MyBase.New(start, [end])
    End Sub

    Public Overrides Function Copy() As Slot
        Dim oCopy = New NoWorkSlot(Start, [End])
        oCopy.CopyFrom(Me)
        Return oCopy
    End Function
End Class

End Namespace
