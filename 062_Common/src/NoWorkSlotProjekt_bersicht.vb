' Scheduler slot subclass for non-working time; Copy builds a new instance of this same type from
' Start and End, then CopyFrom fills in the remaining slot settings.
Imports Telerik.Windows.Controls.ScheduleView

Public Class NoWorkSlotProjektÜbersicht
    Inherits Slot

    Public Sub New(start As Global.System.DateTime, [end] As Global.System.DateTime)
        MyBase.New(start, [end])

    End Sub

    Public Overrides Function Copy() As Slot
        Dim slotKopie As Slot = New NoWorkSlotProjektÜbersicht(MyBase.Start, MyBase.[End])
        slotKopie.CopyFrom(Me)
        Return slotKopie
    End Function
End Class
