' Plain newsletter record whose Copy overwrites all four properties from another instance, so
' lists can store their own copies.
Namespace Classes
  Public Class Newsletter
    Public Property Datum As DateTime
    Public Property PDFFileName As String = ""
    Public Property Beschreibung As String = ""
    Public Property Version As String = ""

    Public Sub Copy(ByVal pSource As Newsletter)
      _Datum = pSource.Datum
      _PDFFileName = pSource.PDFFileName
      _Beschreibung = pSource.Beschreibung
      Me.Version = pSource.Version
    End Sub

  End Class

End Namespace
