' Holds one record of the values below as properties that notify listeners: an Integer key, a code
' of up to four characters, several Double amounts, two optional dates and an Integer. Each
' property follows one pattern: a public name constant, a private backing field with its default,
' and a setter that compares the new value with the stored one before storing it and calling
' OnPropertyChanged from the base class. No call order is required. A new instance starts with
' zeros, an empty string and Nothing for both dates.
Namespace DataClasses
    ''' <summary>
    ''' Each setter raises PropertyChanged with its *PropertyName constant, and only when the stored
    ''' value actually changes.
    ''' </summary>
    Public Class MitarbLohndaten
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' This constant is the name passed to OnPropertyChanged, so a subscriber can compare the
        ''' event's property name with it instead of a literal.
        ''' </summary>
        Public Const RecordNrPropertyName = "RecordNr"
        Private _RecordNr As Integer = 0
        Public Property RecordNr() As Integer
            Get
                Return _RecordNr
            End Get
            Set(ByVal value As Integer)
                ' The comparison is exact, so setting 0 on a new instance raises no event because
                ' the field already holds 0.
                If value <> _RecordNr Then
                    _RecordNr = value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only the Nummer setter reads this limit. Changing it affects later assignments and
        ''' leaves values already stored uncut.
        ''' </summary>
        Public Const NummerMaxLen = 4
        Public Const NummerPropertyName = "Nummer"
        ''' <summary>
        ''' The field starts as "" and the setter maps Nothing to "", so the getter never returns
        ''' Nothing.
        ''' </summary>
        Private _Nummer As String = ""
        Public Property Nummer() As String
            Get
                Return _Nummer
            End Get
            Set(ByVal value As String)
                ' Nothing becomes "" and longer input is cut to NummerMaxLen characters, so
                ' "12345" is stored as "1234". The comparison uses the cut value, so setting
                ' "12345" again when "1234" is stored raises no event.
                Dim newVal As String = Left(If(value, ""), NummerMaxLen)
                ' String.Equals with two strings compares ordinally and case-sensitively, so
                ' storing "ab" over "AB" raises PropertyChanged.
                If Not String.Equals(newVal, _Nummer) Then
                    _Nummer = newVal
                    OnPropertyChanged(NummerPropertyName)
                End If
            End Set
        End Property

        Public Const StdLohnAktPropertyName = "StdLohnAkt"
        Private _StdLohnAkt As Double = 0
        Public Property StdLohnAkt() As Double
            Get
                Return _StdLohnAkt
            End Get
            Set(ByVal value As Double)
                ' Double comparison with <> treats 0.0 and -0.0 as equal, so swapping them raises
                ' nothing. NaN is unequal to itself, so assigning NaN raises the event every time.
                If value <> _StdLohnAkt Then
                    _StdLohnAkt = value
                    OnPropertyChanged(StdLohnAktPropertyName)
                End If
            End Set
        End Property

        Public Const StdLohnBisherPropertyName = "StdLohnBisher"
        Private _StdLohnBisher As Double = 0
        Public Property StdLohnBisher() As Double
            Get
                Return _StdLohnBisher
            End Get
            Set(ByVal value As Double)
                ' The same Double rules apply here: NaN always counts as a change, and a change of
                ' sign on zero does not.
                If value <> _StdLohnBisher Then
                    _StdLohnBisher = value
                    OnPropertyChanged(StdLohnBisherPropertyName)
                End If
            End Set
        End Property

        Public Const StdLohnBisherGueltigBisPropertyName = "StdLohnBisherGueltigBis"
        Private _StdLohnBisherGueltigBis As Nullable(Of DateTime) = Nothing
        Public Property StdLohnBisherGueltigBis() As Nullable(Of DateTime)
            Get
                Return _StdLohnBisherGueltigBis
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                ' If either side is Nothing, the comparison yields Nothing, GetValueOrDefault
                ' gives False, and the value counts as changed. Setting Nothing while Nothing is
                ' stored therefore still raises PropertyChanged.
                If Not (value = _StdLohnBisherGueltigBis).GetValueOrDefault() Then
                    _StdLohnBisherGueltigBis = value
                    OnPropertyChanged(StdLohnBisherGueltigBisPropertyName)
                End If
            End Set
        End Property

        Public Const StdLohnNeuPropertyName = "StdLohnNeu"
        Private _StdLohnNeu As Double = 0
        Public Property StdLohnNeu() As Double
            Get
                Return _StdLohnNeu
            End Get
            Set(ByVal value As Double)
                ' The same Double comparison applies. A value that differs only in the last bit
                ' from the stored one still counts as a change.
                If value <> _StdLohnNeu Then
                    _StdLohnNeu = value
                    OnPropertyChanged(StdLohnNeuPropertyName)
                End If
            End Set
        End Property

        Public Const StdLohnNeuGueltigAbPropertyName = "StdLohnNeuGueltigAb"
        Private _StdLohnNeuGueltigAb As Nullable(Of DateTime) = Nothing
        Public Property StdLohnNeuGueltigAb() As Nullable(Of DateTime)
            Get
                Return _StdLohnNeuGueltigAb
            End Get
            Set(ByVal value As Nullable(Of DateTime))
                ' The same Nullable comparison applies: any assignment involving Nothing raises
                ' PropertyChanged, even Nothing over Nothing.
                If Not (value = _StdLohnNeuGueltigAb).GetValueOrDefault() Then
                    _StdLohnNeuGueltigAb = value
                    OnPropertyChanged(StdLohnNeuGueltigAbPropertyName)
                End If
            End Set
        End Property

        Public Const PraemienlohnPropertyName = "Praemienlohn"
        Private _Praemienlohn As Integer = 0
        Public Property Praemienlohn() As Integer
            Get
                Return _Praemienlohn
            End Get
            Set(ByVal value As Integer)
                ' This is an exact Integer comparison, the same as RecordNr, with 0 as the
                ' starting value.
                If value <> _Praemienlohn Then
                    _Praemienlohn = value
                    OnPropertyChanged(PraemienlohnPropertyName)
                End If
            End Set
        End Property

        Public Const GehaltPropertyName = "Gehalt"
        Private _Gehalt As Double = 0
        Public Property Gehalt() As Double
            Get
                Return _Gehalt
            End Get
            Set(ByVal value As Double)
                ' The same Double comparison applies. Gehalt is the last property, and like every
                ' other setter it raises exactly one event per accepted change.
                If value <> _Gehalt Then
                    _Gehalt = value
                    OnPropertyChanged(GehaltPropertyName)
                End If
            End Set
        End Property

    End Class
End Namespace
