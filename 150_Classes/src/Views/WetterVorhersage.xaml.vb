' Declares an empty WetterVorhersage class in the Views namespace.
Namespace Views
Public Class WetterVorhersage

End Class
End Namespace
