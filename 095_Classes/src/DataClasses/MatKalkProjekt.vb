' Holds one material calculation project record and raises property-change notifications through
' PropertyChangedBase. Each setter stores the new value and notifies only when it differs from the
' current one, using the matching PropertyName constant. String setters turn Nothing into "" and
' cut the value to its MaxLen before comparing.
Imports Common.VB.Classes

Namespace DataClasses
Public Class MatKalkProjekt
  Inherits PropertyChangedBase

  ''' <summary>
  ''' Length limits are applied by the setters via Left, and the name constants are the strings sent
  ''' with OnPropertyChanged.
  ''' </summary>
  Public Const BezeichnungMaxLen As Integer = 255
  Public Const BezeichnungPropertyName As String = "Bezeichnung"
  Public Const DefaultMatgruppePropertyName As String = "DefaultMatgruppe"
  Public Const FixeMGKPropertyName As String = "FixeMGK"
  Public Const GemeinkostenPropertyName As String = "Gemeinkosten"
  Public Const GewinnPropertyName As String = "Gewinn"
  Public Const NummerPropertyName As String = "Nummer"
  Public Const PrjNrMaxLen As Integer = 8
  Public Const PrjNrPropertyName As String = "PrjNr"

  Private _Bezeichnung As String = ""
  Private _DefaultMatgruppe As Boolean = False
  Private _FixeMGK As Double = 0.0
  Private _Gemeinkosten As Double = 0.0
  Private _Gewinn As Double = 0.0
  Private _Nummer As Integer = 0
  Private _PrjNr As String = ""

  ''' <summary>
  ''' Max length = 255.
  ''' </summary>
  Public Property Bezeichnung As String
    Get
      Return _Bezeichnung
    End Get
    Set(value As String)
      ' Truncation happens before the comparison, so setting a longer text whose first 255
      ' characters equal the current value raises no notification.
      Dim val As String = Left(If(value, ""), MatKalkProjekt.BezeichnungMaxLen)
      If Not String.Equals(val, _Bezeichnung) Then
        _Bezeichnung = val
        OnPropertyChanged(MatKalkProjekt.BezeichnungPropertyName)
      End If
    End Set
  End Property

  Public Property DefaultMatgruppe As Boolean
    Get
      Return _DefaultMatgruppe
    End Get
    Set(value As Boolean)
      If Not value = _DefaultMatgruppe Then
        _DefaultMatgruppe = value
        OnPropertyChanged(MatKalkProjekt.DefaultMatgruppePropertyName)
      End If
    End Set
  End Property

  Public Property FixeMGK As Double
    Get
      Return _FixeMGK
    End Get
    Set(value As Double)
      ' Doubles are compared exactly, so any change in value, however small, notifies.
      If Not value = _FixeMGK Then
        _FixeMGK = value
        OnPropertyChanged(MatKalkProjekt.FixeMGKPropertyName)
      End If
    End Set
  End Property

  Public Property Gemeinkosten As Double
    Get
      Return _Gemeinkosten
    End Get
    Set(value As Double)
      If Not value = _Gemeinkosten Then
        _Gemeinkosten = value
        OnPropertyChanged(MatKalkProjekt.GemeinkostenPropertyName)
      End If
    End Set
  End Property

  Public Property Gewinn As Double
    Get
      Return _Gewinn
    End Get
    Set(value As Double)
      If Not value = _Gewinn Then
        _Gewinn = value
        OnPropertyChanged(MatKalkProjekt.GewinnPropertyName)
      End If
    End Set
  End Property

  Public Property Nummer As Integer
    Get
      Return _Nummer
    End Get
    Set(value As Integer)
      If Not value = _Nummer Then
        _Nummer = value
        OnPropertyChanged(MatKalkProjekt.NummerPropertyName)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Max length = 8.
  ''' </summary>
  Public Property PrjNr As String
    Get
      Return _PrjNr
    End Get
    Set(value As String)
      ' For example, "123456789" is stored as "12345678".
      Dim val As String = Left(If(value, ""), MatKalkProjekt.PrjNrMaxLen)
      If Not String.Equals(val, _PrjNr) Then
        _PrjNr = val
        OnPropertyChanged(MatKalkProjekt.PrjNrPropertyName)
      End If
    End Set
  End Property

End Class
End Namespace
