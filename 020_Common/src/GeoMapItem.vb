''' <summary>
''' Holds one map entry: a title, a description and a Telerik map location.
''' </summary>
Public Class GeoMapItem
    Public Property Description As String
    Public Property Location As Telerik.Windows.Controls.Map.Location
    Public Property Title As String
End Class
