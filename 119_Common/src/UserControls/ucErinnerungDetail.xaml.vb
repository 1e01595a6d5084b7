' Declares this user control's class with no members or behaviour of its own.
Namespace UserControls
Public Class ucErinnerungDetail
End Class
End Namespace
