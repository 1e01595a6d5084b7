Imports Telerik.Windows.Controls.ScheduleView

''' <summary>
''' Appointment of the crew overview (ViewModelKolonnenuebersicht): a Bauphase of a project or a work-order date,
''' with the activation state of its project.
''' </summary>
Public Class KolonnenÜbersichtAppointment
    Inherits Appointment

    Public Property PrjAktiviert As Boolean

End Class
