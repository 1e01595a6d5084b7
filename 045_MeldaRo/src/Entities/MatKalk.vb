' Holds a record of a text label, two Double amounts, an integer number and a Boolean flag, with
' change notification inherited from Common.Classes.PropertyChangedBase. Each setter compares the
' incoming value with its field and returns early on equality. Otherwise it stores the value and
' passes the matching public name constant to OnPropertyChanged. Only Bezeichnung is normalised
' before the comparison.
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices

Namespace Entities
Public Class MatKalk
    Inherits Common.Classes.PropertyChangedBase

    ''' <summary>
    ''' Max length for Bezeichnung
    ''' </summary>
    Public Const BezeichnungMaxLen As Integer = 255
    Public Const BezeichnungPropertyName As String  = "Bezeichnung"
    Private _Bezeichnung As String  = ""
    ''' <summary>
    ''' Bezeichnung
    ''' </summary>
    Public Property Bezeichnung() As String 
        Get
            Return Me._Bezeichnung
        End Get
        Set(ByVal value As String )
            ' Nothing becomes an empty string and the text is cut to 255 characters, e.g. 400
            ' characters keep the first 255, and only then does String.Equals decide whether to
            ' notify.
            Dim newValue As String = Left(If(value, ""), BezeichnungMaxLen)
            If String.Equals(newValue, Me._Bezeichnung) Then Return
            Me._Bezeichnung = newValue
            Me.OnPropertyChanged(BezeichnungPropertyName)
        End Set
    End Property

    Public Const DefaultMatgruppePropertyName As String  = "DefaultMatgruppe"
    Private _DefaultMatgruppe As Boolean = False
    Public Property DefaultMatgruppe() As Boolean
        Get
            Return Me._DefaultMatgruppe
        End Get
        Set(ByVal value As Boolean)
            ' The flag starts False, so assigning False to a new instance raises no notification.
            If value = Me._DefaultMatgruppe Then Return
            Me._DefaultMatgruppe = value
            Me.OnPropertyChanged(DefaultMatgruppePropertyName)
        End Set
    End Property

    Public Const GemeinkostenPropertyName As String  = "Gemeinkosten"
    Private _Gemeinkosten As Double  = 0.0R
    Public Property Gemeinkosten() As Double 
        Get
            Return Me._Gemeinkosten
        End Get
        Set(ByVal value As Double )
            ' Exact Double equality applies: NaN never matches the stored value and is notified on
            ' every assignment, while re-assigning the same finite number is ignored.
            If value = Me._Gemeinkosten Then Return
            Me._Gemeinkosten = value
            Me.OnPropertyChanged(GemeinkostenPropertyName)
        End Set
    End Property

    Public Const GewinnPropertyName As String  = "Gewinn"
    Private _Gewinn As Double  = 0.0R
    Public Property Gewinn() As Double 
        Get
            Return Me._Gewinn
        End Get
        Set(ByVal value As Double )
            If value = Me._Gewinn Then Return
            Me._Gewinn = value
            Me.OnPropertyChanged(GewinnPropertyName)
        End Set
    End Property

    Public Const NummerPropertyName As String = "Nummer"
    Private _Nummer As Integer = 0
    Public Property Nummer() As Integer
        Get
            Return Me._Nummer
        End Get
        Set(value As Integer)
            If value = Me._Nummer Then Return
            Me._Nummer = value
            Me.OnPropertyChanged(NummerPropertyName)
        End Set
    End Property

End Class
End Namespace
