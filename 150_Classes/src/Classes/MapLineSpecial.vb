' Holds the endpoints, thickness, brush and tooltip text for a line drawn on a map; it carries
' data only.
#Region "Imports"
Imports System.Windows.Media
Imports Telerik.Windows.Controls.Map

#End Region 'Imports

Namespace Classes
Public Class MapLineSpecial

#Region "Properties"

    Public Property LocationStart As Location
    Public Property LocationEnd As Location
    Public Property Thickness As Double
    Public Property Color As SolidColorBrush
    Public Property ToolTip As String

#End Region 'Properties

End Class
End Namespace
