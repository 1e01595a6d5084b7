' Keeps Dauer in step with Personen: setting Personen recomputes Dauer from Arbeitstage, and the
' Dauer setter raises PropertyChanged so listeners see the result. Every other property is
' auto-implemented and raises nothing, so changing Arbeitstage alone leaves Dauer stale until
' Personen is set again.
Imports System.ComponentModel

Namespace DataObjects
Public Class ProjektPositionVelveLor
    Implements INotifyPropertyChanged

#Region "Notify"
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Friend Overridable Sub sendPropertyChanged(ByVal sProp As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sProp))
    End Sub
#End Region

    Private _Dauer As Double
    Private _Personen As Integer

#Region "Properties"
    Public Property ArbeitsStd As Double
    Public Property Arbeitstage As Double
    Public Property Bauphase As Integer
    Public Property BauphaseBez As String

    Public Property Dauer As Double
        Get
            Return Me._Dauer
        End Get
        Set(value As Double)
            Me._Dauer = value
            Me.sendPropertyChanged("Dauer")
        End Set
    End Property

    Public Property Lohnminuten As Long
    Public Property MitarbeiterNachkalk As String
    Public Property Personen As Integer
        Get
            Return Me._Personen
        End Get
        Set(value As Integer)
            ' The field is stored before the recompute so CalculateDauer divides by the new count.
            Me._Personen = value
            Me.CalculateDauer()
        End Set
    End Property

    Public Property Positionen As String
    Public Property PrjNr As String
    Public Property IstGerüst As Boolean
    Public Property GerüstStichtag As Date
#End Region

#Region "Methods"
    ''' <summary>
    ''' Rounds any fraction up, e.g. 10 Arbeitstage / 3 Personen = 3.33 gives 4; zero or negative
    ''' Personen yields 0 instead of dividing.
    ''' </summary>
    Private Sub CalculateDauer()
        Dim dauer As Double = 0
        If Me.Personen > 0 Then
            dauer = Me.Arbeitstage / Me.Personen
            If dauer Mod 1 > 0 Then dauer = Int(dauer) + 1
        End If

        Me.Dauer = dauer
    End Sub
#End Region

End Class
End Namespace
