' Newsletter list that appends copies, so the caller's object stays separate from the stored
' entry.
Namespace Classes
  Public Class NewsletterList
    Inherits ListeBase(Of Newsletter)

    Public Sub AddNewsletter(ByVal pNewsletter As Newsletter)
      Me.Liste.Add(New Newsletter())
      Me.Liste(Me.Liste.Count - 1).Copy(pNewsletter)
    End Sub
  End Class

End Namespace
