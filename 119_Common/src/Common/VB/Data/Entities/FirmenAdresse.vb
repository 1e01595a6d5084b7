' Holds one company address record: name lines, street, postal codes and city, contact data, bank
' data, letterhead and footer texts, and an integer Bundesland. Every string setter turns Nothing
' into "". Fields with a MaxLen constant are also cut to that many characters with Left. Free text
' such as Briefkopf, Brieffuß, the Werbezeilen and UStG13bText keeps any length. Each setter
' stores the result and passes its name constant to OnPropertyChanged only when it differs from
' the stored field. The public constants pair each property's limit with the name that setter
' reports.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class FirmenAdresse
	Inherits PropertyChangedBase

    ''' <summary>
    ''' Each MaxLen constant here is the cut-off its own setter applies, and each PropertyName
    ''' constant is the exact string its setter reports. Changing a name constant changes what
    ''' listeners receive for that property.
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
	''' String fields start as "" and every setter stores a non-Nothing string, so the string
	''' getters never return Nothing.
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

	Public Property Anrede() As String
		Get
			Return _Anrede
		End Get
		Set(ByVal value As String)
			' Because Nothing is normalised first, assigning Nothing to an Anrede that is already
			' "" compares equal and raises no notification.
			Dim newValue As String = Left(If(value, ""), AnredeMaxLen)
			If Not String.Equals(newValue, _Anrede) Then
				_Anrede = newValue
				OnPropertyChanged(AnredePropertyName)
			End If
		End Set
	End Property

	Public Property BankName() As String
		Get
			Return _BankName
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), BankNameMaxLen)
			If Not String.Equals(newValue, _BankName) Then
				_BankName = newValue
				OnPropertyChanged(BankNamePropertyName)
			End If
		End Set
	End Property

	Public Property BIC() As String
		Get
			Return _BIC
		End Get
		Set(ByVal value As String)
			' Left keeps at most 11 characters. A 12-character input loses its last character, and
			' a shorter one is stored unchanged.
			Dim newValue As String = Left(If(value, ""), BICMaxLen)
			If Not String.Equals(newValue, _BIC) Then
				_BIC = newValue
				OnPropertyChanged(BICPropertyName)
			End If
		End Set
	End Property

	Public Property Brieffuß() As String
		Get
			Return _Brieffuß
		End Get
		Set(ByVal value As String)
			' The letterhead and footer texts have no MaxLen, so the whole string is stored
			' whatever its length.
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _Brieffuß) Then
				_Brieffuß = newValue
				OnPropertyChanged(BrieffußPropertyName)
			End If
		End Set
	End Property

	Public Property BrieffußFolgeseite() As String
		Get
			Return _BrieffußFolgeseite
		End Get
		Set(ByVal value As String)
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _BrieffußFolgeseite) Then
				_BrieffußFolgeseite = newValue
				OnPropertyChanged(BrieffußFolgeseitePropertyName)
			End If
		End Set
	End Property

	Public Property Briefkopf() As String
		Get
			Return _Briefkopf
		End Get
		Set(ByVal value As String)
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _Briefkopf) Then
				_Briefkopf = newValue
				OnPropertyChanged(BriefkopfPropertyName)
			End If
		End Set
	End Property

	Public Property BriefkopfFolgeseite() As String
		Get
			Return _BriefkopfFolgeseite
		End Get
		Set(ByVal value As String)
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _BriefkopfFolgeseite) Then
				_BriefkopfFolgeseite = newValue
				OnPropertyChanged(BriefkopfFolgeseitePropertyName)
			End If
		End Set
	End Property

	Public Property Bundesland() As Integer
		Get
			Return _Bundesland
		End Get
		Set(ByVal value As Integer)
			' Plain integer comparison with a default of 0. Assigning 0 to a fresh instance raises
			' nothing.
			If value <> _Bundesland Then
				_Bundesland = value
				OnPropertyChanged(BundeslandPropertyName)
			End If
		End Set
	End Property

	Public Property CreditorID() As String
		Get
			Return _CreditorID
		End Get
		Set(ByVal value As String)
			' Capped at 35 characters by Left before the equality check.
			Dim newValue As String = Left(If(value, ""), CreditorIDMaxLen)
			If Not String.Equals(newValue, _CreditorID) Then
				_CreditorID = newValue
				OnPropertyChanged(CreditorIDPropertyName)
			End If
		End Set
	End Property

	Public Property EMail() As String
		Get
			Return _EMail
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), EMailMaxLen)
			If Not String.Equals(newValue, _EMail) Then
				_EMail = newValue
				OnPropertyChanged(EMailPropertyName)
			End If
		End Set
	End Property

	Public Property HinweisAufbewahrung() As String
		Get
			Return _HinweisAufbewahrung
		End Get
		Set(ByVal value As String)
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _HinweisAufbewahrung) Then
				_HinweisAufbewahrung = newValue
				OnPropertyChanged(HinweisAufbewahrungPropertyName)
			End If
		End Set
	End Property

	Public Property IBAN() As String
		Get
			Return _IBAN
		End Get
		Set(ByVal value As String)
			' Left counts every character, including spaces. An IBAN entered in spaced groups
			' therefore uses some of its 34 characters on the spaces and may be cut short.
			Dim newValue As String = Left(If(value, ""), IBANMaxLen)
			If Not String.Equals(newValue, _IBAN) Then
				_IBAN = newValue
				OnPropertyChanged(IBANPropertyName)
			End If
		End Set
	End Property

	Public Property Name1() As String
		Get
			Return _Name1
		End Get
		Set(ByVal value As String)
			' All four name lines follow the same rule with a cap of 50 characters each.
			Dim newValue As String = Left(If(value, ""), Name1MaxLen)
			If Not String.Equals(newValue, _Name1) Then
				_Name1 = newValue
				OnPropertyChanged(Name1PropertyName)
			End If
		End Set
	End Property

	Public Property Name2() As String
		Get
			Return _Name2
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), Name2MaxLen)
			If Not String.Equals(newValue, _Name2) Then
				_Name2 = newValue
				OnPropertyChanged(Name2PropertyName)
			End If
		End Set
	End Property

	Public Property Name3() As String
		Get
			Return _Name3
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), Name3MaxLen)
			If Not String.Equals(newValue, _Name3) Then
				_Name3 = newValue
				OnPropertyChanged(Name3PropertyName)
			End If
		End Set
	End Property

	Public Property Name4() As String
		Get
			Return _Name4
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), Name4MaxLen)
			If Not String.Equals(newValue, _Name4) Then
				_Name4 = newValue
				OnPropertyChanged(Name4PropertyName)
			End If
		End Set
	End Property

	Public Property NKZ() As String
		Get
			Return _NKZ
		End Get
		Set(ByVal value As String)
			' Only the first 3 characters are kept. For example, "ABCD" is stored as "ABC".
			Dim newValue As String = Left(If(value, ""), NKZMaxLen)
			If Not String.Equals(newValue, _NKZ) Then
				_NKZ = newValue
				OnPropertyChanged(NKZPropertyName)
			End If
		End Set
	End Property

	Public Property Ort() As String
		Get
			Return _Ort
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), OrtMaxLen)
			If Not String.Equals(newValue, _Ort) Then
				_Ort = newValue
				OnPropertyChanged(OrtPropertyName)
			End If
		End Set
	End Property

	Public Property PLZ() As String
		Get
			Return _PLZ
		End Get
		Set(ByVal value As String)
			' The cut happens before the comparison. Setting "123456" stores "12345", and a later
			' "123457" also yields "12345", equals the field and raises no notification.
			Dim newValue As String = Left(If(value, ""), PLZMaxLen)
			If Not String.Equals(newValue, _PLZ) Then
				_PLZ = newValue
				OnPropertyChanged(PLZPropertyName)
			End If
		End Set
	End Property

	Public Property Postfach() As String
		Get
			Return _Postfach
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), PostfachMaxLen)
			If Not String.Equals(newValue, _Postfach) Then
				_Postfach = newValue
				OnPropertyChanged(PostfachPropertyName)
			End If
		End Set
	End Property

	Public Property PPLZ() As String
		Get
			Return _PPLZ
		End Get
		Set(ByVal value As String)
			' The P-prefixed postal code uses the same 5-character cut and the same
			' compare-after-truncate behaviour as PLZ.
			Dim newValue As String = Left(If(value, ""), PPLZMaxLen)
			If Not String.Equals(newValue, _PPLZ) Then
				_PPLZ = newValue
				OnPropertyChanged(PPLZPropertyName)
			End If
		End Set
	End Property

	Public Property Straße() As String
		Get
			Return _Straße
		End Get
		Set(ByVal value As String)
			' Capped at 50 characters before the comparison.
			Dim newValue As String = Left(If(value, ""), StraßeMaxLen)
			If Not String.Equals(newValue, _Straße) Then
				_Straße = newValue
				OnPropertyChanged(StraßePropertyName)
			End If
		End Set
	End Property

	Public Property UStG13bText() As String
		Get
			Return _UStG13bText
		End Get
		Set(ByVal value As String)
			' Uncapped like the letter texts. Only Nothing is replaced by "".
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _UStG13bText) Then
				_UStG13bText = newValue
				OnPropertyChanged(UStG13bTextPropertyName)
			End If
		End Set
	End Property

	Public Property Werbezeilen1() As String
		Get
			Return _Werbezeilen1
		End Get
		Set(ByVal value As String)
			' String.Equals compares ordinally and case-sensitively, so a change in letter case
			' alone stores the value and notifies.
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _Werbezeilen1) Then
				_Werbezeilen1 = newValue
				OnPropertyChanged(Werbezeilen1PropertyName)
			End If
		End Set
	End Property

	Public Property Werbezeilen2() As String
		Get
			Return _Werbezeilen2
		End Get
		Set(ByVal value As String)
			Dim newValue As String = If(value, "")
			' Same uncapped, Nothing-to-"" handling as Werbezeilen1.
			If Not String.Equals(newValue, _Werbezeilen2) Then
				_Werbezeilen2 = newValue
				OnPropertyChanged(Werbezeilen2PropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
