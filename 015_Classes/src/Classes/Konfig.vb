' Holds display settings that raise change notifications for binding. The font size is stored in
' WPF device-independent pixels and exposed in points, and a heading size is derived from it. The
' font size can only be changed through SetSchriftgroessePt, which raises notifications for all
' four size properties.
Imports Common.VB.Classes
Namespace Classes
Public Class Konfig
  Inherits PropertyChangedBase
  Private _NKStellen As Integer
  Private _PositionsFarben As PositionsFarben
  Private _ReihenfolgeBenutzerSpez As Boolean
  Private _Schriftgroesse As Double
  Public Property NKStellen As Integer
    Get
      Return _NKStellen
    End Get
    Set(value As Integer)
      _NKStellen = value
      OnPropertyChanged("NKStellen")
    End Set
  End Property
  Public Property PositionsFarben As PositionsFarben
    Get
      Return _PositionsFarben
    End Get
    Set(value As PositionsFarben)
      _PositionsFarben = value
      OnPropertyChanged("PositionsFarben")
    End Set
  End Property
  Public Property ReihenfolgeBenutzerSpez As Boolean
    Get
      Return _ReihenfolgeBenutzerSpez
    End Get
    Set(value As Boolean)
      _ReihenfolgeBenutzerSpez = value
      OnPropertyChanged("ReihenfolgeBenutzerSpez")
    End Set
  End Property
  Public ReadOnly Property Schriftgroesse As Double
    Get
      Return _Schriftgroesse
    End Get
  End Property
  Public ReadOnly Property SchriftgroessePt As Double
    Get
      Return PixelsToPoints(_Schriftgroesse)
    End Get
  End Property
  Public ReadOnly Property SchriftgroesseUeberschrift As Double
    Get
      ' The heading is one point larger than the body text, capped at 16 pt. A 12 pt body gives 16
      ' px + 1.333 = 17.333 px (13 pt); a 20 pt body gives 26.667 + 1.333 = 28 px, capped to
      ' 21.333 px (16 pt).
      Return Math.Min(Schriftgroesse + PointsToPixels(1), PointsToPixels(16))
    End Get
  End Property
  Public ReadOnly Property SchriftgroesseUeberschriftPt As Double
    Get
      Return PixelsToPoints(SchriftgroesseUeberschrift)
    End Get
  End Property
  ''' <summary>
  ''' At 96 pixels and 72 points per inch, one pixel is 0.75 points, so 16 px becomes 12 pt;
  ''' PointsToPixels is the inverse.
  ''' </summary>
  Private Shared Function PixelsToPoints(pixels As Double) As Double
    Return pixels * 0.75
  End Function
  Private Shared Function PointsToPixels(points As Double) As Double
    Return points * 1.3333333333333333
  End Function
  Public Sub SetSchriftgroessePt(pdblSetSchriftgroessePt As Double)
    _Schriftgroesse = PointsToPixels(pdblSetSchriftgroessePt)
    OnPropertyChanged("Schriftgroesse")
    OnPropertyChanged("SchriftgroesseUeberschrift")
    OnPropertyChanged("SchriftgroessePt")
    OnPropertyChanged("SchriftgroesseUeberschriftPt")
  End Sub

End Class
End Namespace
