' Holds one settings record whose properties report changes through the inherited
' OnPropertyChanged. Each setter normalizes the incoming value, compares it with the stored field
' and, only when they differ, stores it and passes the matching name constant. String setters turn
' Nothing into an empty string, and GeändertWer and UserID are also cut to a maximum length.
' EinstellungenBase only exposes a list of such records, created together with the object.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Entities

Public Class Einstellung
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Each name constant spells exactly its property's name, so the text handed to
    ''' OnPropertyChanged always matches the property that changed.
    ''' </summary>
    Public Const EinstellungPropertyName As String = "Einstellung"
    Public Const GeändertWannPropertyName As String = "GeändertWann"
    Public Const GeändertWerMaxLen As Integer = 100
    Public Const GeändertWerPropertyName As String = "GeändertWer"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const UserIDMaxLen As Integer = 100
    Public Const UserIDPropertyName As String = "UserID"
    Public Const WertPropertyName As String = "Wert"

    Private _Einstellung As String = ""
    Private _GeändertWann As Date? = Nothing
    Private _GeändertWer As String = ""
    Private _RecordNr As Integer = 0
    Private _UserID As String = ""
    Private _Wert As String = ""

    Public Property Einstellung As String
        Get
            Return _Einstellung
        End Get
        Set(value As String)
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Einstellung) Then Exit Property
            _Einstellung = newValue
            OnPropertyChanged(EinstellungPropertyName)
        End Set
    End Property

    Public Property GeändertWann As Date?
        Get
            Return _GeändertWann
        End Get
        Set(value As Date?)
            ' With a nullable Date, the lifted = yields Nothing when either side is Nothing, and
            ' If treats that as False, so setting Nothing over Nothing still stores and signals a
            ' change.
            If value = _GeändertWann Then Exit Property
            _GeändertWann = value
            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    Public Property GeändertWer As String
        Get
            Return _GeändertWer
        End Get
        Set(value As String)
            ' Truncation runs before the comparison, so a longer value whose first 100 characters
            ' equal the stored text counts as unchanged and raises nothing.
            Dim newValue As String = Left(If(value, ""), GeändertWerMaxLen)
            If String.Equals(newValue, _GeändertWer) Then Exit Property
            _GeändertWer = newValue
            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value = _RecordNr Then Exit Property
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Property UserID As String
        Get
            Return _UserID
        End Get
        Set(value As String)
            Dim newValue As String = Left(If(value, ""), UserIDMaxLen)
            If String.Equals(newValue, _UserID) Then Exit Property
            _UserID = newValue
            OnPropertyChanged(UserIDPropertyName)
        End Set
    End Property

    Public Property Wert As String
        Get
            Return _Wert
        End Get
        Set(value As String)
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Wert) Then Exit Property
            _Wert = newValue
            OnPropertyChanged(WertPropertyName)
        End Set
    End Property


End Class

Public Class EinstellungenBase
    Inherits PropertyChangedBase

    ''' <summary>
    ''' The field is assigned only here, so the property returns the same instance every time;
    ''' callers change its entries directly, and those changes raise no notification from this
    ''' class.
    ''' </summary>
    Private _OriginalEinstellungen As List(Of Einstellung) = New List(Of Einstellung)

    Public ReadOnly Property OriginalEinstellungen As List(Of Einstellung)
        Get
            Return _OriginalEinstellungen
        End Get
    End Property

End Class
End Namespace
