''' <summary>
''' Holds one photo row: selection flag, note text and image path.
''' </summary>
Public Class DataObjectPhotoAuflistung
    Public Property IsSelected As Boolean
    Public Property Notizen As String
    Public Property ImageSource As String
End Class
