' Version record of a newsletter, with Copy overwriting its upload date, version number and
' description from another instance.
Namespace Classes
  Public Class NewsletterVersion

    Public Property DatumUpload As DateTime
    Public Property VersionNr As String = ""
    Public Property Beschreibung As String = ""

    Public Sub Copy(ByVal pSource As NewsletterVersion)
      _DatumUpload = pSource.DatumUpload
      _VersionNr = pSource.VersionNr
      _Beschreibung = pSource.Beschreibung
    End Sub
  End Class

End Namespace
