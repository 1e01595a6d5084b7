Option Strict On
Option Explicit On


Namespace UserControls
Partial Public Class ucErinnerungDetail
End Class
End Namespace
