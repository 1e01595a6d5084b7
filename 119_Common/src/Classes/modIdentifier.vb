' Holds one imported picture's metadata (file, device, customer, project, dates, coordinates) in
' ImportBild and collects such records in ImportBilder, built on ListeBase. Records enter the
' collection through AddBild or AddBilder, which store a fresh copy made by Copy, so the
' collection does not keep the caller's instance.
Namespace Classes
Public Class ImportBild

  Public Property AufnahmeDatum As Date?
  Public Property FileName As String = ""
  Public Property GeraeteName As String = ""
  Public Property ImportDatum As Date?
  Public Property KundeName As String = ""
  Public Property KundeNr As String = ""
  Public Property Latitude As Double
  Public Property Longitude As Double
  Public Property PrjNr As String = ""
  Public Property PrjNrAndSuchbegriff As String = ""
  Public Property PrjSuchbegriff As String = ""
  Public Property Reparatur As Boolean
  Public Property ZusatzInfo As String = ""

  ''' <summary>
  ''' Overwrites every property of this instance with the source's values; a Nothing source raises a
  ''' NullReferenceException on the first read.
  ''' </summary>
  Public Sub Copy(pSource As ImportBild)

    Me.FileName = pSource.FileName
    Me.GeraeteName = pSource.GeraeteName
    Me.ImportDatum = pSource.ImportDatum
    Me.AufnahmeDatum = pSource.AufnahmeDatum
    Me.KundeNr = pSource.KundeNr
    Me.KundeName = pSource.KundeName
    Me.Latitude = pSource.Latitude
    Me.Longitude = pSource.Longitude
    Me.PrjNr = pSource.PrjNr
    Me.PrjSuchbegriff = pSource.PrjSuchbegriff
    Me.PrjNrAndSuchbegriff = pSource.PrjNrAndSuchbegriff
    Me.Reparatur = pSource.Reparatur
    Me.ZusatzInfo = pSource.ZusatzInfo
  End Sub

End Class

Public Class ImportBilder
  Inherits ListeBase(Of ImportBild)


  Public Sub New()
    MyBase.New()

  End Sub

#Region "Methods"

  Public Sub AddBild(pBild As ImportBild)
    Me.Liste.Add(New ImportBild())
    ' After Add, the last list element is the new blank record, which Copy then fills.
    Me.Liste(Me.Liste.Count - 1).Copy(pBild)
  End Sub

  ''' <summary>
  ''' An empty sequence adds nothing; otherwise records are appended in enumeration order.
  ''' </summary>
  Public Sub AddBilder(plisBilder As IEnumerable(Of ImportBild))
    For Each bild In plisBilder
      Me.AddBild(bild)
    Next
  End Sub

#End Region  'Methods


End Class

End Namespace
