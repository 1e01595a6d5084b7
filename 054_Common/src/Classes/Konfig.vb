' Holds display settings for bound views and raises OnPropertyChanged on each change: decimal
' places, position colours, a user ordering flag and the font size. The font size is stored in
' pixels at 96 per inch. It is exposed in both pixels and points, together with a derived heading
' size. It can only be set through SetSchriftgroessePt, which notifies all four size properties at
' once.
Namespace Classes
Public Class Konfig
    Inherits Common.VB.Classes.PropertyChangedBase

    Private _NKStellen As Integer
    Public Property NKStellen As Integer
        Get
            Return _NKStellen
        End Get
        Set(ByVal value As Integer)
            _NKStellen = value
            OnPropertyChanged(NameOf(NKStellen))
        End Set
    End Property

    'Wichtige Verwendet für das Einfärben der gewählten Positionen
    Private _PositionsFarben As Common.VB.Classes.PositionsFarben
    Public Property PositionsFarben As Common.VB.Classes.PositionsFarben
        Get
            Return _PositionsFarben
        End Get
        Set(ByVal value As Common.VB.Classes.PositionsFarben)
            _PositionsFarben = value
            OnPropertyChanged(NameOf(PositionsFarben))
        End Set
    End Property

    'True= die automatisch einsortierten Positionesn eines AWs, die manuell verschoben wurden, verbleiben
    '     an dieser Position
    Private _ReihenfolgeBenutzerSpez As Boolean
    Public Property ReihenfolgeBenutzerSpez As Boolean
        Get
            Return _ReihenfolgeBenutzerSpez
        End Get
        Set(ByVal value As Boolean)
            _ReihenfolgeBenutzerSpez = value
            OnPropertyChanged(NameOf(ReihenfolgeBenutzerSpez))
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until SetSchriftgroessePt is called. The heading size is then 1 pt, because the
    ''' heading always adds 1 pt to the body size.
    ''' </summary>
    Private _Schriftgroesse As Double
    Public ReadOnly Property Schriftgroesse As Double
        Get
            Return _Schriftgroesse
        End Get
    End Property
    Public ReadOnly Property SchriftgroessePt As Double
        Get
            ' Multiplying by 0.75 is 72/96, so 16 px gives 12 pt.
            Return PixelsToPoints(_Schriftgroesse)
        End Get
    End Property

    Public ReadOnly Property SchriftgroesseUeberschrift As Double
        Get
            ' The heading is one point larger than the body, capped at 16 pt. A 12 pt body (16 px)
            ' gives 17.33 px, which is 13 pt. A 16 pt body (21.33 px) would give 22.67 px and is
            ' capped at 21.33 px.
            Return Math.Min(Schriftgroesse + PointsToPixels(1), PointsToPixels(16))
        End Get
    End Property
    Public ReadOnly Property SchriftgroesseUeberschriftPt As Double
        Get
            Return PixelsToPoints(SchriftgroesseUeberschrift)
        End Get
    End Property

    Private Shared Function PixelsToPoints(ByVal pixels As Double) As Double
        Return pixels * 0.75
    End Function

    Private Shared Function PointsToPixels(points As Double) As Double
        Return points * 96 / 72
    End Function

    ''' <summary>
    ''' The three derived properties have no setters of their own. Their bindings refresh only
    ''' because this method raises their names here too.
    ''' </summary>
    Public Sub SetSchriftgroessePt(pdblSetSchriftgroessePt As Double)
        _Schriftgroesse = PointsToPixels(pdblSetSchriftgroessePt)
        OnPropertyChanged(NameOf(Schriftgroesse))
        OnPropertyChanged(NameOf(SchriftgroesseUeberschrift))
        OnPropertyChanged(NameOf(SchriftgroessePt))
        OnPropertyChanged(NameOf(SchriftgroesseUeberschriftPt))
    End Sub

End Class

End Namespace
