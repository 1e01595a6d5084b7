' Describes one synchronisation entry: the area, whether it marks a deletion, what it refers to,
' the company number, and when and by whom it was synchronised. Each setter writes its backing
' field and calls OnPropertyChanged with the property's name constant only when the value changes.
' The string setters replace Nothing with an empty string and keep at most 100 characters.
Namespace Common.VB.Data.Entities
Public Class TeltaLiaCloudGlobalSynchro
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' All three string limits are 100. The setters below cut with the literal 100 rather than
    ''' these constants, so changing a limit needs both edits.
    ''' </summary>
    Public Const BereichMaxLen As Integer = 100

    Public Const SynchronisiertVonMaxLen As Integer = 100

    Public Const BezugAufMaxLen As Integer = 100

    Public Const RecordNrPropertyName = "RecordNr"
    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Public Const BereichPropertyName = "Bereich"
    Private _Bereich As String = ""
    Public Property Bereich As String
        Get
            Return _Bereich
        End Get
        Set(value As String)
            ' A 120-character area name keeps its first 100 characters. The ordinal comparison
            ' that follows then decides whether a notification is raised.
            Dim e As String = Left(If(value, ""), 100)
            If Not String.Equals(e, _Bereich) Then
                _Bereich = e
                OnPropertyChanged(BereichPropertyName)
            End If
        End Set
    End Property

    Public Const LöschenPropertyName = "Löschen"
    ''' <summary>
    ''' Each switch between True and False notifies once, while repeated assignments of the same
    ''' value do not.
    ''' </summary>
    Private _Löschen As Boolean = False
    Public Property Löschen As Boolean
        Get
            Return _Löschen
        End Get
        Set(value As Boolean)
            If value <> _Löschen Then
                _Löschen = value
                OnPropertyChanged(LöschenPropertyName)
            End If
        End Set
    End Property

    Public Const BezugAufPropertyName = "BezugAuf"
    Private _BezugAuf As String = ""
    Public Property BezugAuf As String
        Get
            Return _BezugAuf
        End Get
        Set(value As String)
            Dim e As String = Left(If(value, ""), 100)
            ' The cut comes before the comparison, so two references that agree in their first 100
            ' characters count as equal.
            If Not String.Equals(e, _BezugAuf) Then
                _BezugAuf = e
                OnPropertyChanged(BezugAufPropertyName)
            End If
        End Set
    End Property

    Public Const FirmenNrPropertyName = "FirmenNr"
    Private _FirmenNr As Integer = 0
    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set(value As Integer)
            ' Zero is both the initial value and a valid input, so setting 0 on a fresh object
            ' raises nothing.
            If value <> _FirmenNr Then
                _FirmenNr = value
                OnPropertyChanged(FirmenNrPropertyName)
            End If
        End Set
    End Property

    Public Const SynchronisiertAmPropertyName = "SynchronisiertAm"
    Private _SynchronisiertAm As Date? = Nothing
    Public Property SynchronisiertAm As Date?
        Get
            Return _SynchronisiertAm
        End Get
        Set(value As Date?)
            ' If either the stored or the new timestamp is Nothing, the comparison yields Nothing
            ' and GetValueOrDefault returns False. The assignment and notification then run, even
            ' for Nothing over Nothing.
            If Not (value = _SynchronisiertAm).GetValueOrDefault() Then
                _SynchronisiertAm = value
                OnPropertyChanged(SynchronisiertAmPropertyName)
            End If
        End Set
    End Property

    Public Const SynchronisiertVonPropertyName = "SynchronisiertVon"
    Private _SynchronisiertVon As String = ""
    Public Property SynchronisiertVon As String
        Get
            Return _SynchronisiertVon
        End Get
        Set(value As String)
            ' This follows the same rule as Bereich: Nothing becomes an empty string and at most
            ' 100 characters are kept.
            Dim e As String = Left(If(value, ""), 100)
            If Not String.Equals(e, _SynchronisiertVon) Then
                _SynchronisiertVon = e
                OnPropertyChanged(SynchronisiertVonPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
