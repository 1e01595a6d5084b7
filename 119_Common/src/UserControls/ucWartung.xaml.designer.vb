Option Strict On
Option Explicit On


Namespace UserControls
Partial Public Class ucWartung
End Class
End Namespace
