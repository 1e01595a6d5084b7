Option Strict On
Option Explicit On


Partial Public Class MainWindow
    Inherits System.Windows.Window
    
    
End Class
