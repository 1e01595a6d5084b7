Option Strict On
Option Explicit On


Namespace UserControls
Partial Public Class ucBuchungDetail
End Class
End Namespace
