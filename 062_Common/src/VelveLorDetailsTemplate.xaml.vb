''' <summary>
''' Code-behind with no members; the template is defined by its XAML.
''' </summary>
Public Class VelveLorDetailsTemplate


End Class
