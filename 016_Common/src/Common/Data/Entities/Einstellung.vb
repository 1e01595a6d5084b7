' Holds one settings record as a bindable entity. Each property setter first normalizes the
' incoming value. It returns early when nothing changed, and otherwise stores the value and raises
' OnPropertyChanged with the matching name constant. Null strings become empty strings, and both
' user-name fields are cut to 100 characters, so listeners see only changes of normalized values.
Option Strict On
Option Explicit On

Imports Common.Classes

Namespace Common.Data.Entities

Public Class Einstellung
    Inherits PropertyChangedBase

    Public Const EinstellungPropertyName As String = "Einstellung"
    Dim _Einstellung As String = ""
    ''' <summary>
    ''' Backs _Einstellung and notifies under EinstellungPropertyName, so listeners receive
    ''' "Einstellung" rather than this property's own name.
    ''' </summary>
    Public Property dv() As String
        Get
            Return _Einstellung
        End Get
        Set(ByVal value As String)
            ' Null is stored as "", so assigning Nothing to an empty value raises no notification.
            Dim temp = If(value, "")
            If String.Equals(temp, _Einstellung) Then
                Return
            End If
            _Einstellung = temp
            OnPropertyChanged(EinstellungPropertyName)
        End Set
    End Property

    Public Const GeändertWannPropertyName As String = "GeändertWann"
    Dim _GeändertWann As Date? = Nothing

    Public Property GeändertWann() As Date?
        Get
            Return _GeändertWann
        End Get
        Set(ByVal value As Date?)
            ' Nullable comparison yields Nothing when either side is Nothing, and If treats that
            ' as False, so such assignments always store and notify.
            If value = _GeändertWann Then
                Return
            End If
            _GeändertWann = value
            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    Public Const GeändertWerMaxLen As Integer = 100
    Public Const GeändertWerPropertyName As String = "GeändertWer"
    Dim _GeändertWer As String = ""
    Public Property GeändertWer() As String
        Get
            Return _GeändertWer
        End Get
        Set(ByVal value As String)
            ' Left keeps at most 100 characters, matching GeändertWerMaxLen: a 150-character name
            ' is stored as its first 100, and a later value sharing those 100 raises nothing.
            Dim temp = Left(If(value, ""), 100)
            If String.Equals(temp, _GeändertWer) Then
                Return
            End If
            _GeändertWer = temp
            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Dim _RecordNr As Int32 = 0

    Public Property RecordNr() As Int32
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Int32)
            If value = _RecordNr Then
                Return
            End If
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const UserIDMaxLen As Integer = 100
    Public Const UserIDPropertyName As String = "UserID"
    Dim _UserID As String = ""
    Public Property UserID() As String
        Get
            Return _UserID
        End Get
        Set(ByVal value As String)
            ' Same truncation and null handling as GeändertWer, bounded by UserIDMaxLen.
            Dim temp = Left(If(value, ""), 100)
            If String.Equals(temp, _UserID) Then
                Return
            End If
            _UserID = temp
            OnPropertyChanged(UserIDPropertyName)
        End Set
    End Property

    Public Const WertPropertyName As String = "Wert"
    Dim _Wert As String = ""
    Public Property Wert() As String
        Get
            Return _Wert
        End Get
        Set(ByVal value As String)
            Dim temp = If(value, "")
            If String.Equals(temp, _Wert) Then
                Return
            End If
            _Wert = temp
            OnPropertyChanged(WertPropertyName)
        End Set
    End Property

End Class
End Namespace
