' Holds one row of a synchronisation table as an object that reports its own changes. Every setter
' first normalises its input. It then returns early if the stored value would stay the same.
' Otherwise it stores the value and calls OnPropertyChanged with the matching name constant, so
' listeners hear only about real changes. String properties never hold Nothing and never exceed
' their MaxLen constant, because a null input is replaced by an empty string and long input is
' cut.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
#Disable Warning IDE1006 ' Namensstilregeln

''' <summary>
''' Tabelle zur Synchronisation. Nach einem Update der Syncro-Bereiche wird hier der Tag eingetragen
''' </summary>
Public Class TeltaLiaCloudGlobalSynchro
    Inherits PropertyChangedBase
    Public Sub New()

    End Sub
    ''' <summary>
    ''' These names are passed to OnPropertyChanged and equal the property names, so renaming a
    ''' property means updating its constant too.
    ''' </summary>
    Public Const FirmenNrPropertyName As String = "FirmenNr"
    Public Const BereichPropertyName As String = "Bereich"
    Public Const BezugAufPropertyName As String = "BezugAuf"
    Public Const SynchronisiertAmPropertyName As String = "SynchronisiertAm"
    Public Const SynchronisiertVonPropertyName As String = "SynchronisiertVon"
    Public Const LöschenPropertyName As String = "Löschen"
    Public Const RecordNrPropertyName As String = "RecordNr"

    ''' <summary>
    ''' The string setters apply these limits through Left, so longer input is cut, not rejected: a
    ''' 120-character Bereich is stored as its first 100 characters.
    ''' </summary>
    Public Const BereichMaxLen As Integer = 100
    Public Const BezugAufMaxLen As Integer = 100
    Public Const SynchronisiertVonMaxLen As Integer = 100

    Private _FirmenNr As Integer = 0
    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set(value As Integer)
            If value = _FirmenNr Then Return
            _FirmenNr = value
            OnPropertyChanged(FirmenNrPropertyName)
        End Set
    End Property

    Private _Bereich As String = ""
    Public Property Bereich As String
        Get
            Return _Bereich
        End Get
        Set(value As String)
            ' Nothing becomes an empty string before truncation, and the comparison uses the
            ' truncated value. Assigning a longer string whose first 100 characters equal the
            ' current value therefore changes nothing and raises no notification.
            Dim s As String = Left(If(value, ""), BereichMaxLen)
            If String.Equals(s, _Bereich) Then Return
            _Bereich = s
            OnPropertyChanged(BereichPropertyName)
        End Set
    End Property

    Private _BezugAuf As String = ""
    Public Property BezugAuf As String
        Get
            Return _BezugAuf
        End Get
        Set(value As String)
            Dim s As String = Left(If(value, ""), BezugAufMaxLen)
            If String.Equals(s, _BezugAuf) Then Return
            _BezugAuf = s
            OnPropertyChanged(BezugAufPropertyName)
        End Set
    End Property

    Private _SynchronisiertAm As Date?
    Public Property SynchronisiertAm As Date?
        Get
            Return _SynchronisiertAm
        End Get
        Set(value As Date?)
            ' With a nullable Date, the comparison yields Nothing when either side is Nothing, and
            ' If treats that as False. A change to or from Nothing therefore always stores and
            ' notifies, and so does assigning Nothing while the value is already Nothing.
            If value = _SynchronisiertAm Then Return
            _SynchronisiertAm = value
            OnPropertyChanged(SynchronisiertAmPropertyName)
        End Set
    End Property

    Private _SynchronisiertVon As String = ""
    Public Property SynchronisiertVon As String
        Get
            Return _SynchronisiertVon
        End Get
        Set(value As String)
            Dim s As String = Left(If(value, ""), SynchronisiertVonMaxLen)
            If String.Equals(s, _SynchronisiertVon) Then Return
            _SynchronisiertVon = s
            OnPropertyChanged(SynchronisiertVonPropertyName)
        End Set
    End Property


    Private _Löschen As Boolean = False
    Public Property Löschen As Boolean
        Get
            Return _Löschen
        End Get
        Set(value As Boolean)
            If value = _Löschen Then Return
            _Löschen = value
            OnPropertyChanged(LöschenPropertyName)
        End Set
    End Property

    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value = _RecordNr Then Return
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property


End Class
End Namespace
#Enable Warning IDE1006 ' Namensstilregeln
