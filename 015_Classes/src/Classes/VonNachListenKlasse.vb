' Holds one copy entry: the quantity taken over, the copy flags, and the source and target project
' positions it applies to.
Imports System.Collections.Generic
Imports ViewModels

Namespace Classes
Public Class VonNachListenKlasse

  Public Property SollMenge As Double
  Public Property IstMenge As Double
  Public Property KopiereFremd As Boolean
  Public Property KopiereLohn As Boolean
  Public Property PrjPosVonListe As  List(Of ProjektPositionViewModel)
  Public Property PrjPosNachListe As List(Of ProjektPositionViewModel)
  Public Property KopiereMaterial As Boolean
End Class
End Namespace
