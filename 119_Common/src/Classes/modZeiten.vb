' Holds one imported time entry for an employee and project in ImportZeit and collects copies of
' such entries in ImportZeiten, a ListeBase collection filled through AddZeit or AddZeiten.
Namespace Classes
Public Class ImportZeit

  Public Property Datum As Date
  ''' <summary>
  ''' Unlike the project strings, these text properties start as Nothing, and Copy carries Nothing
  ''' across unchanged.
  ''' </summary>
  Public Property LohnartBez As String
  Public Property LohnartNr As String
  Public Property MitarbeiterRecNr As Integer
  Public Property Name1 As String
  Public Property PrjNr As String = ""
  Public Property PrjNrAndSuchbegriff As String = ""
  Public Property PrjSuchbegriff As String = ""
  Public Property Stunden_1 As Single
  Public Property ZeitGeht As Date
  Public Property ZeitKommt As Date

  ''' <summary>
  ''' Copies every property; a Nothing source raises a NullReferenceException.
  ''' </summary>
  Public Sub Copy(pSource As ImportZeit)

    Me.PrjNr = pSource.PrjNr
    Me.PrjSuchbegriff = pSource.PrjSuchbegriff
    Me.PrjNrAndSuchbegriff = pSource.PrjNrAndSuchbegriff
    Me.Datum = pSource.Datum
    Me.ZeitKommt = pSource.ZeitKommt
    Me.ZeitGeht = pSource.ZeitGeht
    Me.MitarbeiterRecNr = pSource.MitarbeiterRecNr
    Me.Name1 = pSource.Name1
    Me.Stunden_1 = pSource.Stunden_1
    Me.LohnartNr = pSource.LohnartNr
    Me.LohnartBez = pSource.LohnartBez
  End Sub

End Class

Public Class ImportZeiten
  Inherits ListeBase(Of ImportZeit)


  Public Sub New()
    MyBase.New()

  End Sub

#Region "Methods"

  Public Sub AddZeit(pZeit As ImportZeit)
    Me.Liste.Add(New ImportZeit())
    Me.Liste(Me.Liste.Count - 1).Copy(pZeit)
  End Sub

  ''' <summary>
  ''' Each entry is copied via AddZeit in enumeration order; the source entries stay untouched.
  ''' </summary>
  Public Sub AddZeiten(plisZeiten As IEnumerable(Of ImportZeit))
    For Each Zeit In plisZeiten
      Me.AddZeit(Zeit)
    Next
  End Sub

#End Region  'Methods

End Class

End Namespace
