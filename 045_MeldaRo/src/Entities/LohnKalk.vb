' Holds a record of a text label, six Double amounts, an integer number and a Boolean flag, with
' change notification inherited from Common.Classes.PropertyChangedBase. Each setter follows the
' same sequence: normalise if needed, compare with the stored field, return early on equality,
' otherwise store and pass the matching public name constant to OnPropertyChanged. Only
' Bezeichnung is normalised, by turning Nothing into an empty string and cutting it to 255
' characters. The Double values are stored as given, with no range or sign checks.
Imports System.CodeDom.Compiler
Imports System.Runtime.CompilerServices

Namespace Entities
Public Class LohnKalk
    Inherits Common.Classes.PropertyChangedBase

    ''' <summary>
    ''' The public name constants let a listener compare the name passed to OnPropertyChanged
    ''' without repeating a literal string.
    ''' </summary>
    Public Const AuslTagPropertyName As String  = "AuslTag"
    Private _AuslTag As Double  = 0.0R
    Public Property AuslTag() As Double 
        Get
            Return Me._AuslTag
        End Get
        Set(ByVal value As Double )
            ' The = test on Double never matches NaN, so assigning NaN is stored and notified
            ' every time; assigning 0.0 to a new instance matches the default and is ignored.
            If value = Me._AuslTag Then Return
            Me._AuslTag = value
            Me.OnPropertyChanged(AuslTagPropertyName)
        End Set
    End Property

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
            ' Truncation comes before the comparison, so a 260-character label whose first 255
            ' characters equal the stored one counts as unchanged and raises nothing.
            Dim newValue As String = Left(If(value, ""), BezeichnungMaxLen)
            If String.Equals(newValue, Me._Bezeichnung) Then Return
            Me._Bezeichnung = newValue
            Me.OnPropertyChanged(BezeichnungPropertyName)
        End Set
    End Property

    Public Const BezLohnPropertyName As String  = "BezLohn"
    Private _BezLohn As Double  = 0.0R
    Public Property BezLohn() As Double 
        Get
            Return Me._BezLohn
        End Get
        Set(ByVal value As Double )
            If value = Me._BezLohn Then Return
            Me._BezLohn = value
            Me.OnPropertyChanged(BezLohnPropertyName)
        End Set
    End Property

    Public Const DefaultLohngruppePropertyName As String  = "DefaultLohngruppe"
    Private _DefaultLohngruppe As Boolean = False
    Public Property DefaultLohngruppe() As Boolean
        Get
            Return Me._DefaultLohngruppe
        End Get
        Set(ByVal value As Boolean)
            If value = Me._DefaultLohngruppe Then Return
            Me._DefaultLohngruppe = value
            Me.OnPropertyChanged(DefaultLohngruppePropertyName)
        End Set
    End Property

    Public Const FixeLGKPropertyName As String  = "FixeLGK"
    Private _FixeLGK As Double  = 0.0R
    Public Property FixeLGK() As Double 
        Get
            Return Me._FixeLGK
        End Get
        Set(ByVal value As Double )
            If value = Me._FixeLGK Then Return
            Me._FixeLGK = value
            Me.OnPropertyChanged(FixeLGKPropertyName)
        End Set
    End Property

    Public Const GemeinkostenPropertyName As String  = "Gemeinkosten"
    Private _Gemeinkosten As Double  = 0.0R
    Public Property Gemeinkosten() As Double 
        Get
            Return Me._Gemeinkosten
        End Get
        Set(ByVal value As Double )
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
            ' Nummer's setter omits ByVal, which VB assumes by default, so it behaves like the
            ' other setters.
            If value = Me._Nummer Then Return
            Me._Nummer = value
            Me.OnPropertyChanged(NummerPropertyName)
        End Set
    End Property

    Public Const VerLohnPropertyName As String  = "VerLohn"
    Private _VerLohn As Double  = 0.0R
    Public Property VerLohn() As Double 
        Get
            Return Me._VerLohn
        End Get
        Set(ByVal value As Double )
            If value = Me._VerLohn Then Return
            ' The comparison is exact, with no tolerance: 0.1 + 0.2 differs from 0.3 in binary, so
            ' assigning that sum over a stored 0.3 counts as a change and is notified.
            Me._VerLohn = value
            Me.OnPropertyChanged(VerLohnPropertyName)
        End Set
    End Property

End Class
End Namespace
