Option Strict On
Option Explicit On


Namespace UserControls
Partial Public Class ucProjektDetail
End Class
End Namespace
