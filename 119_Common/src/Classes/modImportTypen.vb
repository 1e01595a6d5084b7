' Holds one imported document's project, file and date data in ImportDoku and gathers copies of
' such records in ImportDokus, a ListeBase collection filled through AddDoku or AddDokus.
Namespace Classes
Public Class ImportDoku

  Public Property DokuBezeichnung As String = ""
  Public Property FileName As String = ""
  Public Property ImportDatum As Date
  Public Property PrjNr As String = ""
  Public Property PrjNrAndSuchbegriff As String = ""
  Public Property PrjSuchbegriff As String = ""
  Public Property Reparatur As Boolean

  ''' <summary>
  ''' Copies all seven properties; ImportDatum is a plain Date here, so an unset source yields
  ''' Date.MinValue rather than Nothing.
  ''' </summary>
  Public Sub Copy(pSource As ImportDoku)

    Me.PrjNr = pSource.PrjNr
    Me.PrjSuchbegriff = pSource.PrjSuchbegriff
    Me.PrjNrAndSuchbegriff = pSource.PrjNrAndSuchbegriff
    Me.Reparatur = pSource.Reparatur
    Me.FileName = pSource.FileName
    Me.ImportDatum = pSource.ImportDatum
    Me.DokuBezeichnung = pSource.DokuBezeichnung
  End Sub
End Class


Public Class ImportDokus
  Inherits ListeBase(Of ImportDoku)


  Public Sub New()
    MyBase.New()

  End Sub

#Region "Methods"

  ''' <summary>
  ''' Stores a copy, so later changes to pDoku do not reach the list.
  ''' </summary>
  Public Sub AddDoku(pDoku As ImportDoku)
    Me.Liste.Add(New ImportDoku())
    Me.Liste(Me.Liste.Count - 1).Copy(pDoku)
  End Sub

  Public Sub AddDokus(plisDokus As IEnumerable(Of ImportDoku))
    For Each doku In plisDokus
      Me.AddDoku(doku)
    Next
  End Sub

#End Region  'Methods

End Class

End Namespace
