' Holds a title record made of a construction phase number, its description, a designation and a
' number, and raises a property-change notification only when a stored value really changes. Each
' string setter turns Nothing into an empty string and cuts the value to its MaxLen limit before
' comparing it with the stored value. ProjektPositionZuweisen copies all four values from a
' ProjektPosition through these setters, so the same trimming and notification rules apply.
Imports MeldaRo.Entities

Namespace Entities
Public Class Titel
    Inherits Common.Classes.PropertyChangedBase

    ''' <summary>
    ''' These name constants are passed to OnPropertyChanged and match the property names.
    ''' </summary>
    Public Const BauphasePropertyName As String = "Bauphase"
    Private _Bauphase As Integer = 0
    Public Const BauphaseBezMaxLen As Integer = 100
    Public Const BauphaseBezPropertyName As String = "BauphaseBez"
    Private _BauphaseBez As String = ""
    Public Const BezeichnungMaxLen As Integer = 80
    Public Const BezeichnungPropertyName As String = "Bezeichnung"
    Private _Bezeichnung As String = ""
    Public Const NrMaxLen As Integer = 50
    Public Const NrPropertyName As String = "Nr"
    Private _Nr As String = ""

    Public Property Bauphase() As Integer
        Get
            Return _Bauphase
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value returns early, so no change event fires.
            If _Bauphase = value Then
                Exit Property
            End If
            _Bauphase = value
            OnPropertyChanged(BauphasePropertyName)
        End Set
    End Property

    Public Property BauphaseBez() As String
        Get
            Return _BauphaseBez
        End Get
        Set(ByVal value As String)
            ' The comparison uses the trimmed value. A 120-character string is stored as its first
            ' 100 characters, and assigning it again raises no event.
            Dim SafeValue As String = Left(If(value, ""), BauphaseBezMaxLen)
            If String.Equals(SafeValue, _BauphaseBez) Then
                Exit Property
            End If
            _BauphaseBez = SafeValue
            OnPropertyChanged(BauphaseBezPropertyName)
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal value As String)
            Dim SafeValue As String = Left(If(value, ""), BezeichnungMaxLen)
            If String.Equals(SafeValue, _Bezeichnung) Then
                Exit Property
            End If
            _Bezeichnung = SafeValue
            OnPropertyChanged(BezeichnungPropertyName)
        End Set
    End Property

    Public Property Nr() As String
        Get
            Return _Nr
        End Get
        Set(ByVal value As String)
            Dim SafeValue As String = Left(If(value, ""), NrMaxLen)
            If String.Equals(SafeValue, _Nr) Then
                Exit Property
            End If
            _Nr = SafeValue
            OnPropertyChanged(NrPropertyName)
        End Set
    End Property

    Public Sub ProjektPositionZuweisen(pProjektPosition As ProjektPosition)
        ' Each assignment may raise its own notification. A Nothing argument throws on this first
        ' read, before any value changes.
        Me.Bauphase = pProjektPosition.Bauphase
        Me.BauphaseBez = pProjektPosition.BauphaseBez
        Me.Bezeichnung = pProjektPosition.Bezeichnung
        Me.Nr = pProjektPosition.Nr
    End Sub

End Class


End Namespace
