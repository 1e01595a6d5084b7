' Holds one global synchronisation record as properties that report their changes: three strings
' capped at 100 characters, two integers, a flag and an optional date. Every setter first
' normalises its input and compares it with the stored field. Only when the two differ does it
' store the value and pass the matching name constant to OnPropertyChanged from
' PropertyChangedBase. No setter reads another property, so the properties can be assigned in any
' order.
Namespace Common.VB.Data.Entities
Public Class TeltaLiaCloudGlobalSynchro
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' The setters cut to a literal 100 of their own rather than reading these MaxLen constants, so
    ''' the two must be kept equal by hand.
    ''' </summary>
    Public Const BereichMaxLen As Integer = 100
    ''' <summary>
    ''' Each PropertyName string equals its property's name and is the name handed to
    ''' OnPropertyChanged, so renaming a property means changing its constant too.
    ''' </summary>
    Public Const BereichPropertyName As String = "Bereich"
    Public Const BezugAufMaxLen As Integer = 100
    Public Const BezugAufPropertyName As String = "BezugAuf"
    Public Const FirmenNrPropertyName As String = "FirmenNr"
    Public Const LöschenPropertyName As String = "Löschen"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const SynchronisiertAmPropertyName As String = "SynchronisiertAm"
    Public Const SynchronisiertVonMaxLen As Integer = 100
    Public Const SynchronisiertVonPropertyName As String = "SynchronisiertVon"

    Private _Bereich As String = ""
    Public Property Bereich As String
        Get
            Return _Bereich
        End Get
        Set(value As String)
            ' Nothing becomes "" and Left keeps at most 100 characters, returning shorter text
            ' whole; a 120-character value is stored as its first 100, so reading it back differs
            ' from what was set.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 100)
            ' String.Equals compares ordinally and case-sensitively, so "abc" replacing "ABC"
            ' notifies, while a long value that cuts down to the stored text does not.
            If Not String.Equals(val, _Bereich) Then
                _Bereich = val
                OnPropertyChanged(BereichPropertyName)
            End If
        End Set
    End Property

    Private _BezugAuf As String = ""
    Public Property BezugAuf As String
        Get
            Return _BezugAuf
        End Get
        Set(value As String)
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 100)
            If Not String.Equals(val, _BezugAuf) Then
                _BezugAuf = val
                OnPropertyChanged(BezugAufPropertyName)
            End If
        End Set
    End Property

    Private _FirmenNr As Integer = 0
    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set(value As Integer)
            ' Zero is both the initial value and an ordinary value, so setting 0 on a fresh object
            ' sends no notification.
            If value <> _FirmenNr Then
                _FirmenNr = value
                OnPropertyChanged(FirmenNrPropertyName)
            End If
        End Set
    End Property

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

    Private _SynchronisiertAm? As Date = Nothing
    Public Property SynchronisiertAm As Date?
        Get
            Return _SynchronisiertAm
        End Get
        Set(value As Date?)
            ' If either side is Nothing, the comparison yields Nothing, GetValueOrDefault turns
            ' that into False and Not into True. Setting Nothing over Nothing therefore still
            ' stores and notifies every time, and only two equal dates are skipped.
            If Not (value = _SynchronisiertAm).GetValueOrDefault() Then
                _SynchronisiertAm = value
                OnPropertyChanged(SynchronisiertAmPropertyName)
            End If
        End Set
    End Property

    Private _SynchronisiertVon As String = ""
    Public Property SynchronisiertVon As String
        Get
            Return _SynchronisiertVon
        End Get
        Set(value As String)
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 100)
            If Not String.Equals(val, _SynchronisiertVon) Then
                _SynchronisiertVon = val
                OnPropertyChanged(SynchronisiertVonPropertyName)
            End If
        End Set
    End Property

End Class

End Namespace
