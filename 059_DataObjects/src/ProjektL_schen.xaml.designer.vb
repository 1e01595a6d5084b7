Option Strict On
Option Explicit On


Partial Public Class ProjektLöschen
    Inherits System.Windows.Window

End Class
