''' <summary>
''' One entry of a list or combo box: the value written to the field and the text shown.
''' </summary>
Public Class ListOption

    Public Property ExportOption As String
    Public Property DisplayOption As String

End Class
