' Plain data record with three auto-properties: BildNr, DateiEndung and DateiPfad.
Namespace DataClasses
Public Class AusschreibenBild

    Public Property BildNr As Integer
    Public Property DateiEndung As String
    Public Property DateiPfad As String

End Class
End Namespace
