''' <summary>
''' Main window class; it declares no members or behaviour of its own.
''' </summary>
Public Class MainWindow

End Class
