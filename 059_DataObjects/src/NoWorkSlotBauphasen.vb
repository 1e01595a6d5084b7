' A scheduler slot type for no-work spans whose Copy builds the same subtype, so copies are not
' reduced to plain Slot.
Imports Telerik.Windows.Controls.ScheduleView

Public Class NoWorkSlotBauphasen
    Inherits Slot

    Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
        MyBase.New(start, [end])
    End Sub

    Public Overrides Function Copy() As Slot
        Dim result = New NoWorkSlotBauphasen(MyBase.Start, MyBase.[End])
        result.CopyFrom(Me)
        Return result
    End Function
End Class
