' Holds one company address record, with letter texts and bank details, as an entity that reports
' property changes through the inherited OnPropertyChanged. Every setter follows one pattern: map
' Nothing to an empty string, for most string properties cut the text to the matching MaxLen
' constant with Left, compare with the stored field, and only on a difference store the value and
' signal the change. The comparison comes after truncation, so what is compared is exactly what
' would be stored. The integer property Bundesland skips normalization and is compared directly.
Option Strict On
Option Explicit On
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Entities

Public Class FirmenAdresse
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Each MaxLen constant is read only by the setter whose name shares its prefix, as the number
    ''' of characters Left keeps; properties without one, such as Briefkopf, HinweisAufbewahrung or
    ''' the Werbezeilen pair, accept text of any length.
    ''' </summary>
    Public Const AnredeMaxLen As Integer = 50
    Public Const AnredePropertyName As String = "Anrede"
    Public Const BankNameMaxLen As Integer = 50
    Public Const BankNamePropertyName As String = "BankName"
    Public Const BICMaxLen As Integer = 11
    Public Const BICPropertyName As String = "BIC"
    Public Const BrieffußFolgeseitePropertyName As String = "BrieffußFolgeseite"
    Public Const BrieffußPropertyName As String = "Brieffuß"
    Public Const BriefkopfFolgeseitePropertyName As String = "BriefkopfFolgeseite"
    Public Const BriefkopfPropertyName As String = "Briefkopf"
    Public Const BundeslandPropertyName As String = "Bundesland"
    Public Const CreditorIDMaxLen As Integer = 35
    Public Const CreditorIDPropertyName As String = "CreditorID"
    Public Const EMailMaxLen As Integer = 150
    Public Const EMailPropertyName As String = "EMail"
    Public Const HinweisAufbewahrungPropertyName As String = "HinweisAufbewahrung"
    Public Const IBANMaxLen As Integer = 34
    Public Const IBANPropertyName As String = "IBAN"
    Public Const Name1MaxLen As Integer = 50
    Public Const Name1PropertyName As String = "Name1"
    Public Const Name2MaxLen As Integer = 50
    Public Const Name2PropertyName As String = "Name2"
    Public Const Name3MaxLen As Integer = 50
    Public Const Name3PropertyName As String = "Name3"
    Public Const Name4MaxLen As Integer = 50
    Public Const Name4PropertyName As String = "Name4"
    Public Const NKZMaxLen As Integer = 3
    Public Const NKZPropertyName As String = "NKZ"
    Public Const OrtMaxLen As Integer = 50
    Public Const OrtPropertyName As String = "Ort"
    Public Const PLZMaxLen As Integer = 5
    Public Const PLZPropertyName As String = "PLZ"
    Public Const PostfachMaxLen As Integer = 50
    Public Const PostfachPropertyName As String = "Postfach"
    Public Const PPLZMaxLen As Integer = 5
    Public Const PPLZPropertyName As String = "PPLZ"
    Public Const StraßeMaxLen As Integer = 50
    Public Const StraßePropertyName As String = "Straße"
    Public Const UStG13bTextPropertyName As String = "UStG13bText"
    Public Const Werbezeilen1PropertyName As String = "Werbezeilen1"
    Public Const Werbezeilen2PropertyName As String = "Werbezeilen2"

    ''' <summary>
    ''' Fields start as empty strings or 0, and the setters never store Nothing, so readers never
    ''' receive Nothing from a string property.
    ''' </summary>
    Private _Anrede As String = ""
    Private _BankName As String = ""
    Private _BIC As String = ""
    Private _Brieffuß As String = ""
    Private _BrieffußFolgeseite As String = ""
    Private _Briefkopf As String = ""
    Private _BriefkopfFolgeseite As String = ""
    Private _Bundesland As Integer = 0
    Private _CreditorID As String = ""
    Private _EMail As String = ""
    Private _HinweisAufbewahrung As String = ""
    Private _IBAN As String = ""
    Private _KundenID As Integer = 0
    Private _KundeNr As String = ""
    Private _Name1 As String = ""
    Private _Name2 As String = ""
    Private _Name3 As String = ""
    Private _Name4 As String = ""
    Private _NKZ As String = ""
    Private _Ort As String = ""
    Private _PLZ As String = ""
    Private _Postfach As String = ""
    Private _PPLZ As String = ""
    Private _Straße As String = ""
    Private _UStG13bText As String = ""
    Private _Werbezeilen1 As String = ""
    Private _Werbezeilen2 As String = ""

    Public Property Anrede As String
        Get
            Return _Anrede
        End Get
        Set(value As String)
            ' Left returns the whole string when it is shorter than the limit, so "Herr" stays
            ' unchanged, while a 60-character input keeps only its first 50 characters.
            Dim newValue As String = Left(If(value, ""), AnredeMaxLen)
            ' String.Equals compares ordinally and case-sensitively, so replacing "Herr" with
            ' "HERR" counts as a change and is stored and signalled.
            If String.Equals(newValue, _Anrede) Then Exit Property
            _Anrede = newValue
            OnPropertyChanged(AnredePropertyName)
        End Set
    End Property

    Public Property BankName As String
        Get
            Return _BankName
        End Get
        Set(value As String)
            ' A bank name longer than 50 characters is shortened silently; no error tells the
            ' caller that text was dropped.
            Dim newValue As String = Left(If(value, ""), BankNameMaxLen)
            If String.Equals(newValue, _BankName) Then Exit Property
            _BankName = newValue
            OnPropertyChanged(BankNamePropertyName)
        End Set
    End Property

    Public Property BIC As String
        Get
            Return _BIC
        End Get
        Set(value As String)
            ' With a limit of 11, a 13-character input such as "ABCDEFGHIJKLM" is stored as
            ' "ABCDEFGHIJK"; the content itself is not checked.
            Dim newValue As String = Left(If(value, ""), BICMaxLen)
            If String.Equals(newValue, _BIC) Then Exit Property
            _BIC = newValue
            OnPropertyChanged(BICPropertyName)
        End Set
    End Property

    Public Property Brieffuß As String
        Get
            Return _Brieffuß
        End Get
        Set(value As String)
            ' The letter footer is not truncated, so only Nothing is altered, becoming an empty
            ' string.
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Brieffuß) Then Exit Property
            _Brieffuß = newValue
            OnPropertyChanged(BrieffußPropertyName)
        End Set
    End Property

    Public Property BrieffußFolgeseite As String
        Get
            Return _BrieffußFolgeseite
        End Get
        Set(value As String)
            ' Same rule as Brieffuß: any length is kept and only Nothing is replaced by "".
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _BrieffußFolgeseite) Then Exit Property
            _BrieffußFolgeseite = newValue
            OnPropertyChanged(BrieffußFolgeseitePropertyName)
        End Set
    End Property

    Public Property Briefkopf As String
        Get
            Return _Briefkopf
        End Get
        Set(value As String)
            ' Letter header text of any length is stored as given; only Nothing is turned into "".
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Briefkopf) Then Exit Property
            _Briefkopf = newValue
            OnPropertyChanged(BriefkopfPropertyName)
        End Set
    End Property

    Public Property BriefkopfFolgeseite As String
        Get
            Return _BriefkopfFolgeseite
        End Get
        Set(value As String)
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _BriefkopfFolgeseite) Then Exit Property
            _BriefkopfFolgeseite = newValue
            OnPropertyChanged(BriefkopfFolgeseitePropertyName)
        End Set
    End Property

    Public Property Bundesland As Integer
        Get
            Return _Bundesland
        End Get
        Set(value As Integer)
            ' Any Integer is accepted, including 0 and negative numbers; only setting the number
            ' already stored is skipped.
            If value = _Bundesland Then Exit Property
            _Bundesland = value
            OnPropertyChanged(BundeslandPropertyName)
        End Set
    End Property

    Public Property CreditorID As String
        Get
            Return _CreditorID
        End Get
        Set(value As String)
            ' Input is cut to 35 characters before comparing, so two values that differ only after
            ' the 35th character count as equal.
            Dim newValue As String = Left(If(value, ""), CreditorIDMaxLen)
            If String.Equals(newValue, _CreditorID) Then Exit Property
            _CreditorID = newValue
            OnPropertyChanged(CreditorIDPropertyName)
        End Set
    End Property

    Public Property EMail As String
        Get
            Return _EMail
        End Get
        Set(value As String)
            ' Only the length is limited to 150; the text is not checked for an address format, so
            ' any string up to that length is stored.
            Dim newValue As String = Left(If(value, ""), EMailMaxLen)
            If String.Equals(newValue, _EMail) Then Exit Property
            _EMail = newValue
            OnPropertyChanged(EMailPropertyName)
        End Set
    End Property

    Public Property HinweisAufbewahrung As String
        Get
            Return _HinweisAufbewahrung
        End Get
        Set(value As String)
            ' No length limit applies here, unlike most other string properties of this class.
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _HinweisAufbewahrung) Then Exit Property
            _HinweisAufbewahrung = newValue
            OnPropertyChanged(HinweisAufbewahrungPropertyName)
        End Set
    End Property

    Public Property IBAN As String
        Get
            Return _IBAN
        End Get
        Set(value As String)
            ' Spaces are neither removed nor ignored, so they count toward the 34 kept characters;
            ' a value written in groups with spaces loses its tail sooner.
            Dim newValue As String = Left(If(value, ""), IBANMaxLen)
            If String.Equals(newValue, _IBAN) Then Exit Property
            _IBAN = newValue
            OnPropertyChanged(IBANPropertyName)
        End Set
    End Property

    Public Property Name1 As String
        Get
            Return _Name1
        End Get
        Set(value As String)
            ' Example: stored Name1 is a 50-character text, and the new value is that same text
            ' followed by more characters; after Left both are equal, so nothing is stored or
            ' signalled and the extra characters are dropped.
            Dim newValue As String = Left(If(value, ""), Name1MaxLen)
            If String.Equals(newValue, _Name1) Then Exit Property
            _Name1 = newValue
            OnPropertyChanged(Name1PropertyName)
        End Set
    End Property

    Public Property Name2 As String
        Get
            Return _Name2
        End Get
        Set(value As String)
            ' Same rule as Name1 with its own 50-character limit constant, so changing one limit
            ' leaves the other name lines untouched.
            Dim newValue As String = Left(If(value, ""), Name2MaxLen)
            If String.Equals(newValue, _Name2) Then Exit Property
            _Name2 = newValue
            OnPropertyChanged(Name2PropertyName)
        End Set
    End Property

    Public Property Name3 As String
        Get
            Return _Name3
        End Get
        Set(value As String)
            ' Truncated to Name3MaxLen before comparing, exactly like the other name lines.
            Dim newValue As String = Left(If(value, ""), Name3MaxLen)
            If String.Equals(newValue, _Name3) Then Exit Property
            _Name3 = newValue
            OnPropertyChanged(Name3PropertyName)
        End Set
    End Property

    Public Property Name4 As String
        Get
            Return _Name4
        End Get
        Set(value As String)
            ' The last name line follows the same cut-then-compare order with Name4MaxLen.
            Dim newValue As String = Left(If(value, ""), Name4MaxLen)
            If String.Equals(newValue, _Name4) Then Exit Property
            _Name4 = newValue
            OnPropertyChanged(Name4PropertyName)
        End Set
    End Property

    Public Property NKZ As String
        Get
            Return _NKZ
        End Get
        Set(value As String)
            ' The limit is only 3 characters, so "ABCD" is stored as "ABC", and setting "ABCX"
            ' afterwards counts as no change.
            Dim newValue As String = Left(If(value, ""), NKZMaxLen)
            If String.Equals(newValue, _NKZ) Then Exit Property
            _NKZ = newValue
            OnPropertyChanged(NKZPropertyName)
        End Set
    End Property

    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(value As String)
            ' Cut to 50 characters; the text is not checked further.
            Dim newValue As String = Left(If(value, ""), OrtMaxLen)
            If String.Equals(newValue, _Ort) Then Exit Property
            _Ort = newValue
            OnPropertyChanged(OrtPropertyName)
        End Set
    End Property

    Public Property PLZ As String
        Get
            Return _PLZ
        End Get
        Set(value As String)
            ' Only the length is limited: "123456" becomes "12345", and letters are kept because
            ' the setter does no digit check.
            Dim newValue As String = Left(If(value, ""), PLZMaxLen)
            If String.Equals(newValue, _PLZ) Then Exit Property
            _PLZ = newValue
            OnPropertyChanged(PLZPropertyName)
        End Set
    End Property

    Public Property Postfach As String
        Get
            Return _Postfach
        End Get
        Set(value As String)
            ' Post box text is cut to 50 characters and otherwise stored as given.
            Dim newValue As String = Left(If(value, ""), PostfachMaxLen)
            If String.Equals(newValue, _Postfach) Then Exit Property
            _Postfach = newValue
            OnPropertyChanged(PostfachPropertyName)
        End Set
    End Property

    Public Property PPLZ As String
        Get
            Return _PPLZ
        End Get
        Set(value As String)
            ' PPLZ has the same 5-character limit as PLZ but its own constant and field, so the
            ' two are set and signalled separately.
            Dim newValue As String = Left(If(value, ""), PPLZMaxLen)
            If String.Equals(newValue, _PPLZ) Then Exit Property
            _PPLZ = newValue
            OnPropertyChanged(PPLZPropertyName)
        End Set
    End Property

    Public Property Straße As String
        Get
            Return _Straße
        End Get
        Set(value As String)
            ' Street text longer than 50 characters is shortened without notice.
            Dim newValue As String = Left(If(value, ""), StraßeMaxLen)
            If String.Equals(newValue, _Straße) Then Exit Property
            _Straße = newValue
            OnPropertyChanged(StraßePropertyName)
        End Set
    End Property

    Public Property UStG13bText As String
        Get
            Return _UStG13bText
        End Get
        Set(value As String)
            ' This text is not truncated; only Nothing becomes "".
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _UStG13bText) Then Exit Property
            _UStG13bText = newValue
            OnPropertyChanged(UStG13bTextPropertyName)
        End Set
    End Property

    Public Property Werbezeilen1 As String
        Get
            Return _Werbezeilen1
        End Get
        Set(value As String)
            ' Both Werbezeilen properties accept text of any length, so a caller that writes them
            ' into fixed space must limit the text itself.
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Werbezeilen1) Then Exit Property
            _Werbezeilen1 = newValue
            OnPropertyChanged(Werbezeilen1PropertyName)
        End Set
    End Property

    Public Property Werbezeilen2 As String
        Get
            Return _Werbezeilen2
        End Get
        Set(value As String)
            Dim newValue As String = If(value, "")
            If String.Equals(newValue, _Werbezeilen2) Then Exit Property
            _Werbezeilen2 = newValue
            OnPropertyChanged(Werbezeilen2PropertyName)
        End Set
    End Property
End Class
End Namespace
