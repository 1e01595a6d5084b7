' Holds a flat set of company settings as text, flag, whole-number and decimal values behind
' change-notifying properties, with no loading, saving or other processing. Every setter follows
' the same path: normalise the incoming value, compare it with the stored field, leave early if
' nothing differs, otherwise store it and raise the change through the inherited OnPropertyChanged
' with the matching name constant. For text, normalising means turning Nothing into "" and cutting
' the result to the matching MaxLen constant. No property reads or changes another, so callers may
' fill them in any order.
Option Strict On
Option Explicit On

Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Entities

''' <summary>
''' Entität für Systemtabelle Firmen.
''' Dies sind reine Datenobjekte ohne weitere Verarbeitungslogik,
''' ausgelagert einfach, um die eigentliche Klasse Settings kleiner zu halten.
''' </summary>
Public Class FirmenSonstiges
    Inherits PropertyChangedBase

    ''' <summary>
    ''' PropertyChanged reports these names, so each must spell its property exactly, or bound views
    ''' miss the change.
    ''' </summary>
    Public Const AkkordlohnPropertyName As String = "Akkordlohn"
    ''' <summary>
    ''' Each MaxLen constant is the exact length its setter passes to Left, so changing one changes
    ''' how much text is kept. Public Const values are compiled into every assembly that uses them,
    ''' so callers elsewhere keep the old number until they are rebuilt.
    ''' </summary>
    Public Const AuftragsNrMaxLen As Integer = 10
    Public Const AuftragsNrPropertyName As String = "AuftragsNr"
    Public Const BestellNrMaxLen As Integer = 10
    Public Const BestellNrPropertyName As String = "BestellNr"
    Public Const GutschriftGleicheEinstellungPropertyName As String = "GutschriftGleicheEinstellung"
    Public Const GutschriftNrMaxLen As Integer = 10
    Public Const GutschriftNrPropertyName As String = "GutschriftNr"
    ''' <summary>
    ''' MareonUNR allows 20 characters, twice the 10 used by the other number texts in this class.
    ''' </summary>
    Public Const MareonUNRMaxLen As Integer = 20
    Public Const MareonUNRPropertyName As String = "MareonUNR"
    Public Const ProjektNrMaxLen As Integer = 10
    Public Const ProjektNrPropertyName As String = "ProjektNr"
    ''' <summary>
    ''' Prozent and StdTag are Doubles and have no MaxLen, because their setters do not clamp or
    ''' round anything.
    ''' </summary>
    Public Const ProzentPropertyName As String = "Prozent"
    Public Const RechnungsNrMaxLen As Integer = 10
    Public Const RechnungsNrPropertyName As String = "RechnungsNr"
    Public Const RechNrAnzFixeStellenJahrPropertyName As String = "RechNrAnzFixeStellenJahr"
    Public Const RechNrAnzStellenVorPropertyName As String = "RechNrAnzStellenVor"
    Public Const RechNrJahrFortlaufendPropertyName As String = "RechNrJahrFortlaufend"
    Public Const RechNrMonatPflegenPropertyName As String = "RechNrMonatPflegen"
    Public Const ScheckBlankoPropertyName As String = "ScheckBlanko"
    Public Const ScheckbuchPropertyName As String = "Scheckbuch"
    Public Const ScheckNrPropertyName As String = "ScheckNr"
    Public Const ScheckOrtMaxLen As Integer = 50
    Public Const ScheckOrtPropertyName As String = "ScheckOrt"
    Public Const ScheckUnterschriftMaxLen As Integer = 50
    Public Const ScheckUnterschriftPropertyName As String = "ScheckUnterschrift"
    Public Const StdTagPropertyName As String = "StdTag"
    Public Const SteuerBezeichnungMaxLen As Integer = 20
    Public Const SteuerBezeichnungPropertyName As String = "SteuerBezeichnung"
    Public Const SteuerNrMaxLen As Integer = 20
    Public Const SteuerNrPropertyName As String = "SteuerNr"
    Public Const TeilRechNrAnzStellenVorPropertyName As String = "TeilRechNrAnzStellenVor"
    Public Const TeilRechNrFreiWaehlenPropertyName As String = "TeilRechNrFreiWaehlen"
    Public Const TeilRechnungsNrMaxLen As Integer = 10
    Public Const TeilRechnungsNrPropertyName As String = "TeilRechnungsNr"
    ''' <summary>
    ''' Both the constant value and the property name contain the letter ä, and the two must match
    ''' character for character for bindings to react.
    ''' </summary>
    Public Const WährungMaxLen As Integer = 10
    Public Const WährungPropertyName As String = "Währung"
    Public Const ZweiStellenPflegenPropertyName As String = "ZweiStellenPflegen"

    ''' <summary>
    ''' Flags start as False, numbers as 0 and text as "". A freshly created object therefore
    ''' reports these defaults until it is filled.
    ''' </summary>
    Private _Akkordlohn As Boolean = False
    ''' <summary>
    ''' The text fields are never Nothing. They start as "", and every text setter replaces a
    ''' Nothing argument with "" before storing it, so readers need no null check.
    ''' </summary>
    Private _AuftragsNr As String = ""
    Private _BestellNr As String = ""
    Private _GutschriftGleicheEinstellung As Boolean = False
    Private _GutschriftNr As String = ""
    Private _MareonUNR As String = ""
    Private _ProjektNr As String = ""
    Private _Prozent As Double = 0
    ''' <summary>
    ''' The four Integer settings and ZweiStellenPflegen start at 0, which no setter treats
    ''' specially.
    ''' </summary>
    Private _RechNrAnzFixeStellenJahr As Integer = 0
    Private _RechNrAnzStellenVor As Integer = 0
    Private _RechNrJahrFortlaufend As Integer = 0
    Private _RechNrMonatPflegen As Boolean = False
    Private _RechnungsNr As String = ""
    Private _ScheckBlanko As Boolean = False
    Private _Scheckbuch As Boolean = False
    Private _ScheckNr As Integer = 0
    Private _ScheckOrt As String = ""
    Private _ScheckUnterschrift As String = ""
    Private _StdTag As Double = 0
    Private _SteuerBezeichnung As String = ""
    Private _SteuerNr As String = ""
    Private _TeilRechNrAnzStellenVor As Integer = 0
    Private _TeilRechNrFreiWaehlen As Boolean = False
    Private _TeilRechnungsNr As String = ""
    Private _Währung As String = ""
    Private _ZweiStellenPflegen As Integer = 0

    Public Property Akkordlohn As Boolean
        Get
            ' Getters return the field directly, so reading a property never raises a notification
            ' or changes state.
            Return _Akkordlohn
        End Get
        Set(value As Boolean)
            ' Boolean setters report only when the flag actually flips. Assigning the current
            ' value again is ignored.
            If value = _Akkordlohn Then Exit Property
            ' The field is stored before the notification is raised, so a handler that reads
            ' Akkordlohn while handling the event already sees the new value. Swapping these two
            ' lines would show handlers the old value.
            _Akkordlohn = value
            OnPropertyChanged(AkkordlohnPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The other text properties below follow this same pattern: null to "", cut to length,
    ''' compare, store, notify.
    ''' </summary>
    Public Property AuftragsNr As String
        Get
            Return _AuftragsNr
        End Get
        Set(value As String)
            ' Numbers are held as text of up to 10 characters, so leading zeros survive.
            ' "0000012345" stays as it is, while an 11-character value silently loses its last
            ' character.
            Dim newValue As String = Left(If(value, ""), AuftragsNrMaxLen)
            ' Comparing the truncated text stops repeated notifications. If the field holds
            ' "1234567890" and "12345678901" is assigned, Left gives "1234567890", which is equal,
            ' so nothing is stored or reported.
            If String.Equals(newValue, _AuftragsNr) Then Exit Property
            _AuftragsNr = newValue
            OnPropertyChanged(AuftragsNrPropertyName)
        End Set
    End Property

    Public Property BestellNr As String
        Get
            Return _BestellNr
        End Get
        Set(value As String)
            ' Left returns the whole string when it is shorter than the limit, so "4711" is kept
            ' unchanged. The positive constant rules out the exception Left raises for a negative
            ' length.
            Dim newValue As String = Left(If(value, ""), BestellNrMaxLen)
            ' The shared String.Equals compares ordinally and is case-sensitive. Changing "b-1" to
            ' "B-1" therefore counts as a change and notifies, while assigning Nothing when the
            ' field holds "" compares "" with "" and does nothing.
            If String.Equals(newValue, _BestellNr) Then Exit Property
            _BestellNr = newValue
            OnPropertyChanged(BestellNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' This flag stands alone: setting it neither copies nor alters GutschriftNr or any other value
    ''' in this class.
    ''' </summary>
    Public Property GutschriftGleicheEinstellung As Boolean
        Get
            Return _GutschriftGleicheEinstellung
        End Get
        Set(value As Boolean)
            If value = _GutschriftGleicheEinstellung Then Exit Property
            _GutschriftGleicheEinstellung = value
            OnPropertyChanged(GutschriftGleicheEinstellungPropertyName)
        End Set
    End Property

    Public Property GutschriftNr As String
        Get
            Return _GutschriftNr
        End Get
        Set(value As String)
            ' GutschriftNr gets the same 10-character cut and ordinal comparison as AuftragsNr.
            Dim newValue As String = Left(If(value, ""), GutschriftNrMaxLen)
            If String.Equals(newValue, _GutschriftNr) Then Exit Property
            _GutschriftNr = newValue
            OnPropertyChanged(GutschriftNrPropertyName)
        End Set
    End Property

    Public Property MareonUNR As String
        Get
            Return _MareonUNR
        End Get
        Set(value As String)
            ' A 25-character value keeps only its first 20 characters.
            Dim newValue As String = Left(If(value, ""), MareonUNRMaxLen)
            If String.Equals(newValue, _MareonUNR) Then Exit Property
            _MareonUNR = newValue
            OnPropertyChanged(MareonUNRPropertyName)
        End Set
    End Property

    Public Property ProjektNr As String
        Get
            Return _ProjektNr
        End Get
        Set(value As String)
            ' Whitespace is not trimmed, so spaces count toward the 10 characters. "  12345678",
            ' with two leading spaces, is kept whole, while " 123456789X" loses its X.
            Dim newValue As String = Left(If(value, ""), ProjektNrMaxLen)
            If String.Equals(newValue, _ProjektNr) Then Exit Property
            _ProjektNr = newValue
            OnPropertyChanged(ProjektNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Prozent has no bounds: 150 and -5 are stored exactly as given.
    ''' </summary>
    Public Property Prozent As Double
        Get
            Return _Prozent
        End Get
        Set(value As Double)
            ' Double comparison: NaN never equals itself, so assigning NaN raises the notification
            ' every time. 0.0 and -0.0 compare equal, so switching between them stores nothing and
            ' reports nothing.
            If value = _Prozent Then Exit Property
            _Prozent = value
            OnPropertyChanged(ProzentPropertyName)
        End Set
    End Property

    Public Property RechNrAnzFixeStellenJahr As Integer
        Get
            Return _RechNrAnzFixeStellenJahr
        End Get
        Set(value As Integer)
            ' No range check on these counts: zero and negative values are stored as given.
            ' Turning them into a number format is left to the code that reads them.
            If value = _RechNrAnzFixeStellenJahr Then Exit Property
            _RechNrAnzFixeStellenJahr = value
            OnPropertyChanged(RechNrAnzFixeStellenJahrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Like RechNrAnzFixeStellenJahr, this count takes any Integer value, and a change notifies
    ''' only when the number differs from the stored one.
    ''' </summary>
    Public Property RechNrAnzStellenVor As Integer
        Get
            Return _RechNrAnzStellenVor
        End Get
        Set(value As Integer)
            If value = _RechNrAnzStellenVor Then Exit Property
            _RechNrAnzStellenVor = value
            OnPropertyChanged(RechNrAnzStellenVorPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' RechNrJahrFortlaufend is an Integer, so every distinct number, not just 0 and 1, is stored
    ''' and reported as a change.
    ''' </summary>
    Public Property RechNrJahrFortlaufend As Integer
        Get
            Return _RechNrJahrFortlaufend
        End Get
        Set(value As Integer)
            If value = _RechNrJahrFortlaufend Then Exit Property
            _RechNrJahrFortlaufend = value
            OnPropertyChanged(RechNrJahrFortlaufendPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Setting this flag does not touch RechnungsNr or any counter here. Any combination of these
    ''' values is left to the code that reads them.
    ''' </summary>
    Public Property RechNrMonatPflegen As Boolean
        Get
            Return _RechNrMonatPflegen
        End Get
        Set(value As Boolean)
            If value = _RechNrMonatPflegen Then Exit Property
            _RechNrMonatPflegen = value
            OnPropertyChanged(RechNrMonatPflegenPropertyName)
        End Set
    End Property

    Public Property RechnungsNr As String
        Get
            Return _RechnungsNr
        End Get
        Set(value As String)
            ' Keeps at most 10 characters, compared ordinally after the cut, just like AuftragsNr.
            Dim newValue As String = Left(If(value, ""), RechnungsNrMaxLen)
            If String.Equals(newValue, _RechnungsNr) Then Exit Property
            _RechnungsNr = newValue
            OnPropertyChanged(RechnungsNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' ScheckBlanko and Scheckbuch are checked independently, so both may be True at the same time.
    ''' </summary>
    Public Property ScheckBlanko As Boolean
        Get
            Return _ScheckBlanko
        End Get
        Set(value As Boolean)
            If value = _ScheckBlanko Then Exit Property
            _ScheckBlanko = value
            OnPropertyChanged(ScheckBlankoPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Each Boolean setter compares only its own field, so a run of assignments raises one
    ''' notification per flag that really changes.
    ''' </summary>
    Public Property Scheckbuch As Boolean
        Get
            Return _Scheckbuch
        End Get
        Set(value As Boolean)
            If value = _Scheckbuch Then Exit Property
            _Scheckbuch = value
            OnPropertyChanged(ScheckbuchPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' ScheckNr is a plain stored value. Nothing in this class increments it, so any counting
    ''' happens in the code that reads and writes it.
    ''' </summary>
    Public Property ScheckNr As Integer
        Get
            Return _ScheckNr
        End Get
        Set(value As Integer)
            ' Any Integer up to 2,147,483,647 is accepted, including 0 and negative values.
            If value = _ScheckNr Then Exit Property
            _ScheckNr = value
            OnPropertyChanged(ScheckNrPropertyName)
        End Set
    End Property

    Public Property ScheckOrt As String
        Get
            Return _ScheckOrt
        End Get
        Set(value As String)
            ' The place name is cut to 50 characters.
            Dim newValue As String = Left(If(value, ""), ScheckOrtMaxLen)
            If String.Equals(newValue, _ScheckOrt) Then Exit Property
            _ScheckOrt = newValue
            OnPropertyChanged(ScheckOrtPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Assigning a longer signature text that starts with the same 50 characters as the stored one
    ''' counts as no change.
    ''' </summary>
    Public Property ScheckUnterschrift As String
        Get
            Return _ScheckUnterschrift
        End Get
        Set(value As String)
            ' The signature text is cut to 50 characters.
            Dim newValue As String = Left(If(value, ""), ScheckUnterschriftMaxLen)
            If String.Equals(newValue, _ScheckUnterschrift) Then Exit Property
            _ScheckUnterschrift = newValue
            OnPropertyChanged(ScheckUnterschriftPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' StdTag has no bounds, and the value is stored without rounding.
    ''' </summary>
    Public Property StdTag As Double
        Get
            Return _StdTag
        End Get
        Set(value As Double)
            ' The same Double rules as Prozent apply: NaN always notifies, and -0.0 is treated as
            ' equal to 0.0.
            If value = _StdTag Then Exit Property
            _StdTag = value
            OnPropertyChanged(StdTagPropertyName)
        End Set
    End Property

    Public Property SteuerBezeichnung As String
        Get
            Return _SteuerBezeichnung
        End Get
        Set(value As String)
            ' The tax label keeps at most 20 characters; a 25-character label loses its last 5.
            Dim newValue As String = Left(If(value, ""), SteuerBezeichnungMaxLen)
            If String.Equals(newValue, _SteuerBezeichnung) Then Exit Property
            _SteuerBezeichnung = newValue
            OnPropertyChanged(SteuerBezeichnungPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' SteuerNr keeps 20 characters and is not checked for format. Any characters, including
    ''' spaces, are stored as given.
    ''' </summary>
    Public Property SteuerNr As String
        Get
            Return _SteuerNr
        End Get
        Set(value As String)
            Dim newValue As String = Left(If(value, ""), SteuerNrMaxLen)
            If String.Equals(newValue, _SteuerNr) Then Exit Property
            _SteuerNr = newValue
            OnPropertyChanged(SteuerNrPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' This is stored independently of RechNrAnzStellenVor, so the two counts can hold different
    ''' values.
    ''' </summary>
    Public Property TeilRechNrAnzStellenVor As Integer
        Get
            Return _TeilRechNrAnzStellenVor
        End Get
        Set(value As Integer)
            If value = _TeilRechNrAnzStellenVor Then Exit Property
            _TeilRechNrAnzStellenVor = value
            OnPropertyChanged(TeilRechNrAnzStellenVorPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' This flag does not clear or lock TeilRechnungsNr. Both keep whatever was last assigned to
    ''' them.
    ''' </summary>
    Public Property TeilRechNrFreiWaehlen As Boolean
        Get
            Return _TeilRechNrFreiWaehlen
        End Get
        Set(value As Boolean)
            If value = _TeilRechNrFreiWaehlen Then Exit Property
            _TeilRechNrFreiWaehlen = value
            OnPropertyChanged(TeilRechNrFreiWaehlenPropertyName)
        End Set
    End Property

    Public Property TeilRechnungsNr As String
        Get
            Return _TeilRechnungsNr
        End Get
        Set(value As String)
            ' The same 10-character cut as RechnungsNr applies, independently of it.
            Dim newValue As String = Left(If(value, ""), TeilRechnungsNrMaxLen)
            If String.Equals(newValue, _TeilRechnungsNr) Then Exit Property
            _TeilRechnungsNr = newValue
            OnPropertyChanged(TeilRechnungsNrPropertyName)
        End Set
    End Property

    Public Property Währung As String
        Get
            Return _Währung
        End Get
        Set(value As String)
            ' Währung is cut to 10 characters and not checked against any code list.
            Dim newValue As String = Left(If(value, ""), WährungMaxLen)
            If String.Equals(newValue, _Währung) Then Exit Property
            _Währung = newValue
            OnPropertyChanged(WährungPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' ZweiStellenPflegen notifies on every distinct Integer, so changing it from 1 to 2 reports a
    ''' change just as 0 to 1 does.
    ''' </summary>
    Public Property ZweiStellenPflegen As Integer
        Get
            Return _ZweiStellenPflegen
        End Get
        Set(value As Integer)
            ' This is an Integer, not a Boolean. Any value is stored as given, with no range
            ' check.
            If value = _ZweiStellenPflegen Then Exit Property
            _ZweiStellenPflegen = value
            OnPropertyChanged(ZweiStellenPflegenPropertyName)
        End Set
    End Property

End Class
End Namespace
