' Telerik resource for employees, adding a number and a name to the base resource.
Imports Telerik.Windows.Controls

Public Class MitarbeiterÜbersichtResource
    Inherits Resource

    Public Property Nummer As String
    Public Property Name As String

End Class
