''' <summary>
''' Filled from command-line arguments. OcrToolServerPath is always derived from VelvelorServerPath
''' and never read directly.
''' </summary>
Public Class AppSettings
    Public Property SqlServer As String
    Public Property SqlUser As String
    Public Property SqlPasswort As String
    Public Property VelvelorServerPath As String
    Public Property OcrToolServerPath As String
End Class
