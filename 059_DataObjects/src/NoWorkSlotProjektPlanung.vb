' Telerik ScheduleView slot type for project planning. Copy is overridden so that a copied slot
' keeps this derived type and its settings.
Imports Telerik.Windows.Controls.ScheduleView

Public Class NoWorkSlotProjektPlanung
    Inherits Slot

    Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
        MyBase.New(start, [end])

    End Sub

    Public Overrides Function Copy() As Slot
        Dim slotCopy As NoWorkSlotProjektPlanung = New NoWorkSlotProjektPlanung(Start, [End])
        slotCopy.CopyFrom(Me)
        Return slotCopy
    End Function
End Class
