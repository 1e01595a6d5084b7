' Holds one calculation-group record: a description, a default flag, overhead and profit figures
' as Double, and a number. Every setter compares the incoming value with the stored one, returns
' without side effects when they match, and otherwise stores it and calls the inherited
' OnPropertyChanged with the property's name constant.
Namespace Entities
Public Class FremdKalk 
    Inherits Common.Classes.PropertyChangedBase
    ''' <summary>
    ''' Public, so callers can read the same 255-character limit the Bezeichnung setter enforces.
    ''' </summary>
    Public Const BezeichnungMaxLen As Integer = 255
    Public Const BezeichnungPropertyName As String = "Bezeichnung"
    Private _Bezeichnung As String = ""
    Public Const DefaultFremdgruppePropertyName As String = "DefaultFremdgruppe"
    Private _DefaultFremdgruppe As Boolean = False
    Public Const GemeinkostenPropertyName As String = "Gemeinkosten"
    Private _Gemeinkosten As Double = 0
    Public Const GewinnPropertyName As String = "Gewinn"
    Private _Gewinn As Double = 0
    Public Const NummerPropertyName As String = "Nummer"
    Private _Nummer As Integer = 0
    
    Public Property Bezeichnung() As String 
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' A null description becomes empty and one of 300 characters keeps its first 255, so
            ' the stored text is never null and never longer than the limit.
            Dim tempValue = Left(If(value, ""), BezeichnungMaxLen)
            If String.Equals(tempValue, _Bezeichnung) Then Return
            _Bezeichnung = tempValue
            OnPropertyChanged(BezeichnungPropertyName)
        End Set
    End Property
    
    Public Property DefaultFremdgruppe() As Boolean 
        Get
            Return _DefaultFremdgruppe
        End Get
        Set(value As Boolean)
            If value = _DefaultFremdgruppe Then Return
            _DefaultFremdgruppe = value
            OnPropertyChanged(DefaultFremdgruppePropertyName)
        End Set
    End Property
    
    Public Property Gemeinkosten() As Double 
        Get
            Return _Gemeinkosten
        End Get
        Set(value As Double)
            ' Exact Double equality: 0.1 + 0.2 compared to a stored 0.3 counts as different and
            ' raises a notification, while an identical value does not.
            If value = _Gemeinkosten Then Return
            _Gemeinkosten = value
            OnPropertyChanged(GemeinkostenPropertyName)
        End Set
    End Property
    
    Public Property Gewinn() As Double 
        Get
            Return _Gewinn
        End Get
        Set(value As Double)
            If value = _Gewinn Then Return
            _Gewinn = value
            OnPropertyChanged(GewinnPropertyName)
        End Set
    End Property
    
    Public Property Nummer() As Integer 
        Get
            Return _Nummer
        End Get
        Set(value As Integer)
            If value = _Nummer Then Return
            _Nummer = value
            OnPropertyChanged(NummerPropertyName)
        End Set
    End Property
End Class
End Namespace
