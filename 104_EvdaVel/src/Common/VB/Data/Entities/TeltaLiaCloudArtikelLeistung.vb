' Holds one article or service record as a change-notifying object. Each property keeps a private
' backing field, and its setter stores the new value and calls the base class's OnPropertyChanged
' with the matching name constant only when the value differs. The string setters first turn
' Nothing into an empty string and then cut the text to its column limit with Left, so these
' getters never return Nothing or an over-long string. No property depends on another, so they can
' be set in any order.
Namespace Common.VB.Data.Entities
Public Class XEvdaVelArtikelLeistung
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' The string setters below use these limits. Left keeps the first NrMaxLen characters, so a
    ''' 60-character number is stored as its first 50, while a shorter one is kept whole.
    ''' </summary>
    Public Const NrMaxLen As Integer = 50

    Public Const MengeneinheitMaxLen As Integer = 10

    ''' <summary>
    ''' PosArt holds at most one character. Its setter cuts with the literal 1, which matches this
    ''' constant, so both must be changed together.
    ''' </summary>
    Public Const PosArtMaxLen As Integer = 1

    Public Const BezeichnungMaxLen As Integer = 80

    Public Const GruppeMaxLen As Integer = 80

    Public Const KurztextMaxLen As Integer = 80

    Public Const ErstelltVonMaxLen As Integer = 100

    ''' <summary>
    ''' Each PropertyName constant equals its property's name and is the string passed to
    ''' OnPropertyChanged, so listeners can compare against the constant instead of a literal.
    ''' </summary>
    Public Const RecordNrPropertyName = "RecordNr"
    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            ' Integer properties notify only on a real change, so assigning the current value
            ' again raises nothing.
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Public Const ErstelltAmPropertyName = "ErstelltAm"
    Private _ErstelltAm As Date? = Nothing
    Public Property ErstelltAm As Date?
        Get
            Return _ErstelltAm
        End Get
        Set(value As Date?)
            ' With a Nullable Date, = yields Nothing when either side is Nothing, and
            ' GetValueOrDefault then gives False. The value is therefore stored and notified
            ' whenever the old or new value is Nothing, even Nothing over Nothing. Two equal dates
            ' give True and skip the update.
            If Not (value = _ErstelltAm).GetValueOrDefault() Then
                _ErstelltAm = value
                OnPropertyChanged(ErstelltAmPropertyName)
            End If
        End Set
    End Property

    Public Const ErstelltVonPropertyName = "ErstelltVon"
    Private _ErstelltVon As String = ""
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(value As String)
            ' Nothing becomes an empty string, and the text is then cut to ErstelltVonMaxLen.
            ' String.Equals compares ordinally and case-sensitively, so a change of letter case
            ' alone counts as a change.
            Dim e As String = Left(If(value, ""), ErstelltVonMaxLen)
            If Not String.Equals(e, _ErstelltVon) Then
                _ErstelltVon = e
                OnPropertyChanged(ErstelltVonPropertyName)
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
            If value <> _FirmenNr Then
                _FirmenNr = value
                OnPropertyChanged(FirmenNrPropertyName)
            End If
        End Set
    End Property

    Public Const LfdNrPropertyName = "LfdNr"
    Private _LfdNr As Integer = 0
    Public Property LfdNr As Integer
        Get
            Return _LfdNr
        End Get
        Set(value As Integer)
            If value <> _LfdNr Then
                _LfdNr = value
                OnPropertyChanged(LfdNrPropertyName)
            End If
        End Set
    End Property

    Public Const NrPropertyName = "Nr"
    Private _Nr As String = ""
    Public Property Nr As String
        Get
            Return _Nr
        End Get
        Set(value As String)
            ' Setting Nothing stores an empty string and notifies only if Nr held text before. A
            ' value of 50 characters or fewer is kept unchanged.
            Dim e As String = Left(If(value, ""), NrMaxLen)
            If Not String.Equals(e, _Nr) Then
                _Nr = e
                OnPropertyChanged(NrPropertyName)
            End If
        End Set
    End Property

    Public Const MengeneinheitPropertyName = "Mengeneinheit"
    Private _Mengeneinheit As String = ""
    Public Property Mengeneinheit As String
        Get
            Return _Mengeneinheit
        End Get
        Set(value As String)
            Dim e As String = Left(If(value, ""), MengeneinheitMaxLen)
            If Not String.Equals(e, _Mengeneinheit) Then
                _Mengeneinheit = e
                OnPropertyChanged(MengeneinheitPropertyName)
            End If
        End Set
    End Property

    Public Const PosArtPropertyName = "PosArt"
    Private _PosArt As String = ""
    Public Property PosArt As String
        Get
            Return _PosArt
        End Get
        Set(value As String)
            ' The cut uses the literal 1, not PosArtMaxLen. The two agree, so an input of "AB" is
            ' stored as "A".
            Dim e As String = Left(If(value, ""), 1)
            If Not String.Equals(e, _PosArt) Then
                _PosArt = e
                OnPropertyChanged(PosArtPropertyName)
            End If
        End Set
    End Property

    Public Const BezeichnungPropertyName = "Bezeichnung"
    Private _Bezeichnung As String = ""
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' The literal 80 is used here instead of BezeichnungMaxLen. The values match, but
            ' editing only the constant would not change this cut.
            Dim e As String = Left(If(value, ""), 80)
            If Not String.Equals(e, _Bezeichnung) Then
                _Bezeichnung = e
                OnPropertyChanged(BezeichnungPropertyName)
            End If
        End Set
    End Property

    Public Const GruppePropertyName = "Gruppe"
    Private _Gruppe As String = ""
    Public Property Gruppe As String
        Get
            Return _Gruppe
        End Get
        Set(value As String)
            ' This is the same 80-character cut, again written as a literal that matches
            ' GruppeMaxLen.
            Dim e As String = Left(If(value, ""), 80)
            If Not String.Equals(e, _Gruppe) Then
                _Gruppe = e
                OnPropertyChanged(GruppePropertyName)
            End If
        End Set
    End Property

    Public Const KurztextPropertyName = "Kurztext"
    Private _Kurztext As String = ""
    Public Property Kurztext As String
        Get
            Return _Kurztext
        End Get
        Set(value As String)
            ' The comparison runs after the cut. A new value that differs from the stored one only
            ' beyond character 80 therefore counts as unchanged and raises no notification.
            Dim e As String = Left(If(value, ""), 80)
            If Not String.Equals(e, _Kurztext) Then
                _Kurztext = e
                OnPropertyChanged(KurztextPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
