' Holds one record's fields as change-notifying properties: six text fields and two integer
' numbers. Every text setter first cuts the incoming value to its field's maximum length. Each
' setter then compares the result with the stored value and returns early when they are equal.
' Only a real change stores the value and calls the inherited OnPropertyChanged with the matching
' name constant. That means listeners hear about actual changes only, never about repeated
' assignments.
Namespace Global.Common.VB.Data.Entities
Public Class VelvelorBenutzerFirma
       Inherits Classes.PropertyChangedBase

    ''' <summary>
    ''' The MaxLen constants set the truncation limits in the setters. The PropertyName constants
    ''' are public, so handlers can match a changed name without repeating string literals.
    ''' </summary>
    Public Const AngelegtWannMaxLen As Integer = 10
    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    Public Const AngelegtWerMaxLen As Integer = 50
    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Public Const BenutzerNrPropertyName As String = "BenutzerNr"
    Public Const BriefMaxLen As Integer = 100
    Public Const BriefPropertyName As String = "Brief"
    Public Const FirmennameMaxLen As Integer = 50
    Public Const FirmennamePropertyName As String = "Firmenname"
    Public Const GeändertWannMaxLen As Integer = 10
    Public Const GeändertWannPropertyName As String = "GeändertWann"
    Public Const GeändertWerMaxLen As Integer = 50
    Public Const GeändertWerPropertyName As String = "GeändertWer"
    Public Const RecordNrPropertyName As String = "RecordNr"

    ''' <summary>
    ''' Text fields start as empty strings, so the getters return a string even before any setter
    ''' has run.
    ''' </summary>
    Private _AngelegtWann As String = ""
    Private _AngelegtWer As String = ""
    ''' <summary>
    ''' Nothing for an Integer is 0, so a new instance holds 0. Assigning 0 later raises no
    ''' notification.
    ''' </summary>
    Private _BenutzerNr As Integer = Nothing
    Private _Brief As String = ""
    Private _Firmenname As String = ""
    Private _GeändertWann As String = ""
    Private _GeändertWer As String = ""
    Private _RecordNr As Integer = Nothing

    Public Property AngelegtWann As String
        Get
            Return _AngelegtWann
        End Get
        Set(value As String)
            ' Truncation happens before the comparison. A 12-character value keeps its first 10
            ' characters, and nothing is raised if those already equal the stored text.
            Dim newValue As String = Left(value, AngelegtWannMaxLen)
            ' String.Equals compares ordinally and case-sensitively, so a change in letter case
            ' alone counts as a change.
            If String.Equals(newValue, _AngelegtWann) Then Return
            _AngelegtWann = newValue
            OnPropertyChanged(AngelegtWannPropertyName)
        End Set
    End Property

    Public Property AngelegtWer As String
        Get
            Return _AngelegtWer
        End Get
        Set(value As String)
            Dim newValue As String = Left(value, AngelegtWerMaxLen)
            If String.Equals(newValue, _AngelegtWer) Then Return
            _AngelegtWer = newValue
            OnPropertyChanged(AngelegtWerPropertyName)
        End Set
    End Property

    Public Property BenutzerNr As Integer
        Get
            Return _BenutzerNr
        End Get
        Set(value As Integer)
            ' A plain integer comparison suppresses notification when the same number is assigned
            ' again.
            If value = _BenutzerNr Then Return
            _BenutzerNr = value
            OnPropertyChanged(BenutzerNrPropertyName)
        End Set
    End Property

    Public Property Brief As String
        Get
            Return _Brief
        End Get
        Set(value As String)
            Dim newValue As String = Left(value, BriefMaxLen)
            If String.Equals(newValue, _Brief) Then Return
            _Brief = newValue
            OnPropertyChanged(BriefPropertyName)
        End Set
    End Property

    Public Property Firmenname As String
        Get
            Return _Firmenname
        End Get
        Set(value As String)
            ' A 60-character company name is stored as its first 50 characters, and the remaining
            ' 10 are dropped silently.
            Dim newValue As String = Left(value, FirmennameMaxLen)
            If String.Equals(newValue, _Firmenname) Then Return
            _Firmenname = newValue
            OnPropertyChanged(FirmennamePropertyName)
        End Set
    End Property

    Public Property GeändertWann As String
        Get
            Return _GeändertWann
        End Get
        Set(value As String)
            Dim newValue As String = Left(value, GeändertWannMaxLen)
            If String.Equals(newValue, _GeändertWann) Then Return
            _GeändertWann = newValue
            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    Public Property GeändertWer As String
        Get
            Return _GeändertWer
        End Get
        Set(value As String)
            Dim newValue As String = Left(value, GeändertWerMaxLen)
            If String.Equals(newValue, _GeändertWer) Then Return
            _GeändertWer = newValue
            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            ' This setter follows the same early-return rule as BenutzerNr, starting from 0.
            If value = _RecordNr Then Return
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property


End Class
End Namespace
