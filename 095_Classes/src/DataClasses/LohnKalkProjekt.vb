' Holds one wage-calculation project as bindable properties: a number, two text fields, five
' Double amounts and a Boolean flag. Each property pairs a private backing field with a public
' name constant, and its setter compares, stores and then calls OnPropertyChanged from
' PropertyChangedBase with that constant. Fields start at 0, "" or False. No amount is derived
' from another here, so each value changes only through its own setter.
Imports Common.VB.Classes

Namespace DataClasses
''' <summary>
''' Wage calculation project data for binding. Each setter raises PropertyChanged only when the
''' value actually changes.
''' </summary>
Public Class LohnKalkProjekt : Inherits PropertyChangedBase

  ''' <summary>
  ''' The constructor adds nothing beyond the field initializers, so no setter runs during
  ''' construction.
  ''' </summary>
  Public Sub New()
  
  End Sub

#Region " property: Nummer "

  ''' <summary>
  ''' The name passed to OnPropertyChanged. It must stay equal to the property name, or bound views
  ''' miss the change.
  ''' </summary>
  Public Const NummerPropertyName As String = "Nummer"
  ''' <summary>
  ''' Because the field starts at 0, assigning 0 to Nummer on a new instance stores nothing and
  ''' raises no notification.
  ''' </summary>
  Private _Nummer As Integer = 0
  Public Property Nummer() As Integer
    Get
      Return _Nummer
    End Get
    Set(ByVal value As Integer)
      If value <> _Nummer Then
        ' The field is assigned before OnPropertyChanged so that handlers reading Nummer during
        ' the notification already see the new value; the other setters keep the same order.
        _Nummer = value
        OnPropertyChanged(NummerPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: Bezeichnung "

  Public Const BezeichnungPropertyName As String = "Bezeichnung"
  Private _Bezeichnung As String = ""
  Public Property Bezeichnung() As String
    Get
      Return _Bezeichnung
    End Get
    Set(ByVal value As String)
      ' VB string comparison treats Nothing and "" as equal. Setting Nothing while the value is ""
      ' keeps "" and raises nothing.
      If value <> _Bezeichnung Then
        _Bezeichnung = value
        OnPropertyChanged(BezeichnungPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: BezLohn "

  Public Const BezLohnPropertyName As String = "BezLohn"
  Private _BezLohn As Double = 0
  Public Property BezLohn() As Double
    Get
      Return _BezLohn
    End Get
    Set(ByVal value As Double)
      ' Doubles compare exactly. NaN <> NaN is True, so assigning NaN raises a notification every
      ' time.
      If value <> _BezLohn Then
        _BezLohn = value
        OnPropertyChanged(BezLohnPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: Gemeinkosten "

  Public Const GemeinkostenPropertyName As String = "Gemeinkosten"
  Private _Gemeinkosten As Double = 0
  Public Property Gemeinkosten() As Double
    Get
      Return _Gemeinkosten
    End Get
    Set(ByVal value As Double)
      ' Exact comparison treats -0.0 and 0.0 as equal, so assigning -0.0 while the value is 0
      ' leaves the field unchanged and stays silent.
      If value <> _Gemeinkosten Then
        _Gemeinkosten = value
        OnPropertyChanged(GemeinkostenPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: FixeLGK "

  Public Const FixeLGKPropertyName As String = "FixeLGK"
  Private _FixeLGK As Double = 0
  Public Property FixeLGK() As Double
    Get
      Return _FixeLGK
    End Get
    Set(ByVal value As Double)
      If value <> _FixeLGK Then
        _FixeLGK = value
        OnPropertyChanged(FixeLGKPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: Gewinn "

  Public Const GewinnPropertyName As String = "Gewinn"
  Private _Gewinn As Double = 0
  Public Property Gewinn() As Double
    Get
      Return _Gewinn
    End Get
    Set(ByVal value As Double)
      If value <> _Gewinn Then
        _Gewinn = value
        OnPropertyChanged(GewinnPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: VerLohn "

  Public Const VerLohnPropertyName As String = "VerLohn"
  Private _VerLohn As Double = 0
  Public Property VerLohn() As Double
    Get
      Return _VerLohn
    End Get
    Set(ByVal value As Double)
      If value <> _VerLohn Then
        _VerLohn = value
        OnPropertyChanged(VerLohnPropertyName)
      End If
    End Set
  End Property

#End Region

#Region " property: DefaultLohngruppe "

  Public Const DefaultLohngruppePropertyName As String = "DefaultLohngruppe"
  Private _DefaultLohngruppe As Boolean = False
  Public Property DefaultLohngruppe() As Boolean
    Get
      Return _DefaultLohngruppe
    End Get
    Set(ByVal value As Boolean)
      ' Only a flip between True and False reaches OnPropertyChanged.
      If value <> _DefaultLohngruppe Then
        _DefaultLohngruppe = value
        OnPropertyChanged(DefaultLohngruppePropertyName)
      End If
    End Set
  End Property

#End Region


#Region " property: PrjNr "

  Public Const PrjNrPropertyName As String = "PrjNr"
  ''' <summary>
  ''' Starts as "", not Nothing.
  ''' </summary>
  Private _PrjNr As String = ""
  Public Property PrjNr() As String
    Get
      Return _PrjNr
    End Get
    Set(ByVal value As String)
      ' Nothing can still be stored here: after PrjNr is set to "A", assigning Nothing compares
      ' "A" <> "" as True, stores Nothing and raises the notification, so the getter can then
      ' return Nothing.
      If value <> _PrjNr Then
        _PrjNr = value
        OnPropertyChanged(PrjNrPropertyName)
      End If
    End Set
  End Property

#End Region

End Class
End Namespace
