' List of newsletter versions that stores copies of added items; the sequence overload adds each
' item in enumeration order through the single-item overload, with no duplicate filtering.
Namespace Classes
  Public Class NewsletterVersionen
    Inherits ListeBase(Of NewsletterVersion)

    Public Sub AddNewsletterVersion(ByVal pNewsletterVersion As NewsletterVersion)
      Me.Liste.Add(New NewsletterVersion())
      Me.Liste(Me.Liste.Count - 1).Copy(pNewsletterVersion)
    End Sub

    Public Sub AddNewsletterVersion(ByVal plisNewsletterVersionen As IEnumerable(Of NewsletterVersion))
      For Each item As NewsletterVersion In plisNewsletterVersionen
        Me.AddNewsletterVersion(item)
      Next
    End Sub
  End Class
End Namespace
