' Extends the Telerik schedule resource with picture path, name and number, filled per group.
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Namespace ViewModels
Public Class MitarbeiterÜbersichtResource
    Inherits Resource
    Public Property BildPfad As String
    Public Property Name As String
    Public Property Nummer As String
End Class
End Namespace
