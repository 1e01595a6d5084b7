' Holds one record of named values as a change-notifying object. Each value lives in a private
' backing field and is returned unchanged by its getter. Each value is written through a setter
' that raises a notification only when the stored value really changes. String setters first turn
' Nothing into an empty string and cut the text to a fixed maximum length before comparing, so
' stored strings are never Nothing and never exceed their limit. Number, Boolean and enum setters
' compare the new value directly with the current field. Every notification goes through
' OnPropertyChanged, inherited from PropertyChangedBase, using the public name constant for that
' property.
Namespace Common.VB.Data.Entities
''' <summary>
''' There is no constructor, so a new instance holds only the field initializers: empty strings,
''' False, zeros, and the zero value of EnumAdressgruppe.
''' </summary>
Public Class FIBU
	Inherits Classes.PropertyChangedBase

	''' <summary>
	''' Each PropertyName constant is the exact string passed to OnPropertyChanged. Listeners that
	''' filter by name can compare against these instead of literals. Renaming a property without
	''' updating its constant would make its notifications carry the old name.
	''' </summary>
	Public Const AdressgruppePropertyName As String = "Adressgruppe"
	''' <summary>
	''' Each MaxLen constant gives the truncation limit of a string property. Only the BIC and IBAN
	''' setters read their constant; the others repeat the same number as a literal. Changing a
	''' limit therefore means editing both the constant and the setter.
	''' </summary>
	Public Const AngelegtWannMaxLen As Integer = 10
	Public Const AngelegtWannPropertyName As String = "AngelegtWann"
	Public Const AngelegtWerMaxLen As Integer = 50
	Public Const AngelegtWerPropertyName As String = "AngelegtWer"
	Public Const AuftragssperrePropertyName As String = "Auftragssperre"
	Public Const BankeinzugPropertyName As String = "Bankeinzug"
	Public Const BankleitzahlMaxLen As Integer = 15
	Public Const BankleitzahlPropertyName As String = "Bankleitzahl"
	Public Const Bank_NameMaxLen As Integer = 50
	Public Const Bank_NamePropertyName As String = "Bank_Name"
	Public Const BICMaxLen As Integer = 11
	Public Const BICPropertyName As String = "BIC"
	Public Const GegenkontoPropertyName As String = "Gegenkonto"
	Public Const GeändertWannMaxLen As Integer = 10
	Public Const GeändertWannPropertyName As String = "GeändertWann"
	Public Const GeändertWerMaxLen As Integer = 50
	Public Const GeändertWerPropertyName As String = "GeändertWer"
	Public Const IBANMaxLen As Integer = 34
	Public Const IBANPropertyName As String = "IBAN"
	Public Const KontonummerMaxLen As Integer = 15
	Public Const KontonummerPropertyName As String = "Kontonummer"
	Public Const KundenNrMaxLen As Integer = 7
	Public Const KundenNrPropertyName As String = "KundenNr"
	Public Const LBedPropertyName As String = "LBed"
	Public Const LBedTextMaxLen As Integer = 255
	Public Const LBedTextPropertyName As String = "LBedText"
	Public Const LimitPropertyName As String = "Limit"
	Public Const LohngruppePropertyName As String = "Lohngruppe"
	Public Const MahnkundePropertyName As String = "Mahnkunde"
	Public Const MWStPropertyName As String = "MWSt"
	Public Const PalettenAbholungPropertyName As String = "PalettenAbholung"
	Public Const PalettenLadungPropertyName As String = "PalettenLadung"
	Public Const PalettenMietePropertyName As String = "PalettenMiete"
	Public Const PreisgruppeMaxLen As Integer = 10
	Public Const PreisgruppePropertyName As String = "Preisgruppe"
	Public Const PrivatkundePropertyName As String = "Privatkunde"
	Public Const RabattPropertyName As String = "Rabatt"
	Public Const SVSatzPropertyName As String = "SVSatz"
	Public Const UmsatzPropertyName As String = "Umsatz"
	''' <summary>
	''' The constant is named DatevNr but its value is "ZBedDATEVNr". That value matches the public
	''' property ZBedDATEVNr, not the constant or the backing field.
	''' </summary>
	Public Const ZBedDatevNrPropertyName As String = "ZBedDATEVNr"
	Public Const ZBedFristPropertyName As String = "ZBedFrist"
	Public Const ZBedPropertyName As String = "ZBed"
	Public Const ZBedSkontoPropertyName As String = "ZBedSkonto"
	Public Const ZBedSkontoZeitPropertyName As String = "ZBedSkontoZeit"
	Public Const ZBedTextMaxLen As Integer = 255
	Public Const ZBedTextPropertyName As String = "ZBedText"
	Public Const ZuAbschlagPropertyName As String = "ZuAbschlag"

	''' <summary>
	''' This field has no initializer, so it starts at the enum's zero value until Adressgruppe is
	''' set.
	''' </summary>
	Private _Adressgruppe As EnumAdressgruppe
	''' <summary>
	''' String fields start as "" rather than Nothing, so getters never return Nothing even before
	''' any setter runs. The setters keep that rule by mapping Nothing to "".
	''' </summary>
	Private _AngelegtWann As String = ""
	Private _AngelegtWer As String = ""
	Private _Auftragssperre As Boolean = False
	Private _Bankeinzug As Boolean = False
	Private _Bankleitzahl As String = ""
	Private _Bank_Name As String = ""
	Private _BIC As String = ""
	''' <summary>
	''' Numeric fields start at 0. Setting 0 on a fresh instance therefore raises no notification.
	''' </summary>
	Private _Gegenkonto As Integer = 0
	Private _GeändertWann As String = ""
	Private _GeändertWer As String = ""
	Private _IBAN As String = ""
	Private _Kontonummer As String = ""
	Private _KundenNr As String = ""
	Private _LBed As Integer = 0
	Private _LBedText As String = ""
	Private _Limit As Double = 0
	Private _Lohngruppe As Integer = 0
	Private _Mahnkunde As Boolean = False
	Private _MWSt As Double = 0
	Private _PalettenAbholung As Double = 0
	Private _PalettenLadung As Double = 0
	Private _PalettenMiete As Double = 0
	Private _Preisgruppe As String = ""
	Private _Privatkunde As Boolean = False
	Private _Rabatt As Double = 0
	Private _SVSatz As Double = 0
	Private _Umsatz As Double = 0
	Private _ZBed As Boolean = False
	Private _ZBedDatevNr As Integer = 0
	Private _ZBedFrist As Integer = 0
	Private _ZBedSkonto As Double = 0
	Private _ZBedSkontoZeit As Integer = 0
	Private _ZBedText As String = ""
	Private _ZuAbschlag As Double = 0

	Public Property Adressgruppe As EnumAdressgruppe
		Get
			Return _Adressgruppe
		End Get
		Set(value As EnumAdressgruppe)
			' Enum values are compared by their underlying value, so assigning the current member
			' again raises nothing.
			If value <> _Adressgruppe Then
				_Adressgruppe = value
				OnPropertyChanged(AdressgruppePropertyName)
			End If
		End Set
	End Property

	Public Property AngelegtWann As String
		Get
			Return _AngelegtWann
		End Get
		Set(value As String)
			' If(value, "") replaces Nothing with "", and Left keeps at most 10 characters,
			' returning the whole string when it is shorter. For example, "abcdefghijkl" is stored
			' as "abcdefghij". Setting Nothing when the field is already "" raises no
			' notification.
			Dim b As String = Left(If(value, ""), 10)
			' String.Equals compares ordinally and case-sensitively, and it runs after truncation.
			' So "abc" replacing "ABC" raises a notification, while two inputs that differ only
			' after the 10th character count as equal.
			If Not String.Equals(b, _AngelegtWann) Then
				_AngelegtWann = b
				OnPropertyChanged(AngelegtWannPropertyName)
			End If
		End Set
	End Property

	Public Property AngelegtWer As String
		Get
			Return _AngelegtWer
		End Get
		Set(value As String)
			' This setter follows the same pattern with a limit of 50; the literal must stay in
			' step with AngelegtWerMaxLen.
			Dim b As String = Left(If(value, ""), 50)
			If Not String.Equals(b, _AngelegtWer) Then
				_AngelegtWer = b
				OnPropertyChanged(AngelegtWerPropertyName)
			End If
		End Set
	End Property

	Public Property Auftragssperre As Boolean
		Get
			Return _Auftragssperre
		End Get
		Set(value As Boolean)
			' Boolean setters notify only when the flag actually flips. Assigning True twice
			' raises one notification.
			If value <> _Auftragssperre Then
				_Auftragssperre = value
				OnPropertyChanged(AuftragssperrePropertyName)
			End If
		End Set
	End Property

	Public Property Bankeinzug As Boolean
		Get
			Return _Bankeinzug
		End Get
		Set(value As Boolean)
			If value <> _Bankeinzug Then
				_Bankeinzug = value
				OnPropertyChanged(BankeinzugPropertyName)
			End If
		End Set
	End Property

	Public Property Bankleitzahl As String
		Get
			Return _Bankleitzahl
		End Get
		Set(value As String)
			' Input is neither trimmed nor checked for content, so spaces count toward the
			' 15-character limit.
			Dim b As String = Left(If(value, ""), 15)
			If Not String.Equals(b, _Bankleitzahl) Then
				_Bankleitzahl = b
				OnPropertyChanged(BankleitzahlPropertyName)
			End If
		End Set
	End Property

	Public Property Bank_Name As String
		Get
			Return _Bank_Name
		End Get
		Set(value As String)
			Dim b As String = Left(If(value, ""), 50)
			If Not String.Equals(b, _Bank_Name) Then
				_Bank_Name = b
				OnPropertyChanged(Bank_NamePropertyName)
			End If
		End Set
	End Property

	Public Property BIC As String
		Get
			Return _BIC
		End Get
		Set(value As String)
			' This setter reads BICMaxLen (11), so changing the constant changes the truncation
			' here directly.
			Dim b As String = Left(If(value, ""), BICMaxLen)
			If Not String.Equals(b, _BIC) Then
				_BIC = b
				OnPropertyChanged(BICPropertyName)
			End If
		End Set
	End Property

	Public Property Gegenkonto As Integer
		Get
			Return _Gegenkonto
		End Get
		Set(value As Integer)
			' Integer setters compare exactly. There is no range check, so negative and zero
			' values are stored as given.
			If value <> _Gegenkonto Then
				_Gegenkonto = value
				OnPropertyChanged(GegenkontoPropertyName)
			End If
		End Set
	End Property

	Public Property GeändertWann As String
		Get
			Return _GeändertWann
		End Get
		Set(value As String)
			Dim b As String = Left(If(value, ""), 10)
			If Not String.Equals(b, _GeändertWann) Then
				_GeändertWann = b
				OnPropertyChanged(GeändertWannPropertyName)
			End If
		End Set
	End Property

	Public Property GeändertWer As String
		Get
			Return _GeändertWer
		End Get
		Set(value As String)
			Dim b As String = Left(If(value, ""), 50)
			If Not String.Equals(b, _GeändertWer) Then
				_GeändertWer = b
				OnPropertyChanged(GeändertWerPropertyName)
			End If
		End Set
	End Property

	Public Property IBAN As String
		Get
			Return _IBAN
		End Get
		Set(value As String)
			' The limit comes from IBANMaxLen (34). Spaces count as characters, so a spaced-out
			' value longer than 34 characters loses its last characters.
			Dim b As String = Left(If(value, ""), IBANMaxLen)
			If Not String.Equals(b, _IBAN) Then
				_IBAN = b
				OnPropertyChanged(IBANPropertyName)
			End If
		End Set
	End Property

	Public Property Kontonummer As String
		Get
			Return _Kontonummer
		End Get
		Set(value As String)
			Dim b As String = Left(If(value, ""), 15)
			If Not String.Equals(b, _Kontonummer) Then
				_Kontonummer = b
				OnPropertyChanged(KontonummerPropertyName)
			End If
		End Set
	End Property

	Public Property KundenNr As String
		Get
			Return _KundenNr
		End Get
		Set(value As String)
			' This setter keeps seven characters: "12345678" is stored as "1234567". Setting
			' "12345679" afterwards truncates to the same "1234567", so no second notification
			' follows.
			Dim b As String = Left(If(value, ""), 7)
			If Not String.Equals(b, _KundenNr) Then
				_KundenNr = b
				OnPropertyChanged(KundenNrPropertyName)
			End If
		End Set
	End Property

	Public Property LBed As Integer
		Get
			Return _LBed
		End Get
		Set(value As Integer)
			If value <> _LBed Then
				_LBed = value
				OnPropertyChanged(LBedPropertyName)
			End If
		End Set
	End Property

	Public Property LBedText As String
		Get
			Return _LBedText
		End Get
		Set(value As String)
			' LBedText and ZBedText allow 255 characters, the largest limit in the class.
			Dim b As String = Left(If(value, ""), 255)
			If Not String.Equals(b, _LBedText) Then
				_LBedText = b
				OnPropertyChanged(LBedTextPropertyName)
			End If
		End Set
	End Property

	Public Property Limit As Double
		Get
			Return _Limit
		End Get
		Set(value As Double)
			' Doubles are compared with <> and no tolerance. Values such as 0.1+0.2 and 0.3
			' therefore count as different and notify. 0.0 and -0.0 count as equal and do not
			' notify. NaN is never equal to itself, so assigning NaN over a stored NaN raises a
			' notification every time.
			If value <> _Limit Then
				_Limit = value
				OnPropertyChanged(LimitPropertyName)
			End If
		End Set
	End Property

	Public Property Lohngruppe As Integer
		Get
			Return _Lohngruppe
		End Get
		Set(value As Integer)
			If value <> _Lohngruppe Then
				_Lohngruppe = value
				OnPropertyChanged(LohngruppePropertyName)
			End If
		End Set
	End Property

	Public Property Mahnkunde As Boolean
		Get
			Return _Mahnkunde
		End Get
		Set(value As Boolean)
			If value <> _Mahnkunde Then
				_Mahnkunde = value
				OnPropertyChanged(MahnkundePropertyName)
			End If
		End Set
	End Property

	Public Property MWSt As Double
		Get
			Return _MWSt
		End Get
		Set(value As Double)
			' The value is stored as given, without a range check, so negative values are
			' accepted. The same holds for the other Double properties.
			If value <> _MWSt Then
				_MWSt = value
				OnPropertyChanged(MWStPropertyName)
			End If
		End Set
	End Property

	Public Property PalettenAbholung As Double
		Get
			Return _PalettenAbholung
		End Get
		Set(value As Double)
			If value <> _PalettenAbholung Then
				_PalettenAbholung = value
				OnPropertyChanged(PalettenAbholungPropertyName)
			End If
		End Set
	End Property

	Public Property PalettenLadung As Double
		Get
			Return _PalettenLadung
		End Get
		Set(value As Double)
			If value <> _PalettenLadung Then
				_PalettenLadung = value
				OnPropertyChanged(PalettenLadungPropertyName)
			End If
		End Set
	End Property

	Public Property PalettenMiete As Double
		Get
			Return _PalettenMiete
		End Get
		Set(value As Double)
			If value <> _PalettenMiete Then
				_PalettenMiete = value
				OnPropertyChanged(PalettenMietePropertyName)
			End If
		End Set
	End Property

	Public Property Preisgruppe As String
		Get
			Return _Preisgruppe
		End Get
		Set(value As String)
			Dim b As String = Left(If(value, ""), 10)
			If Not String.Equals(b, _Preisgruppe) Then
				_Preisgruppe = b
				OnPropertyChanged(PreisgruppePropertyName)
			End If
		End Set
	End Property

	Public Property Privatkunde As Boolean
		Get
			Return _Privatkunde
		End Get
		Set(value As Boolean)
			If value <> _Privatkunde Then
				_Privatkunde = value
				OnPropertyChanged(PrivatkundePropertyName)
			End If
		End Set
	End Property

	Public Property Rabatt As Double
		Get
			Return _Rabatt
		End Get
		Set(value As Double)
			If value <> _Rabatt Then
				_Rabatt = value
				OnPropertyChanged(RabattPropertyName)
			End If
		End Set
	End Property

	Public Property SVSatz As Double
		Get
			Return _SVSatz
		End Get
		Set(value As Double)
			If value <> _SVSatz Then
				_SVSatz = value
				OnPropertyChanged(SVSatzPropertyName)
			End If
		End Set
	End Property

	Public Property Umsatz As Double
		Get
			Return _Umsatz
		End Get
		Set(value As Double)
			If value <> _Umsatz Then
				_Umsatz = value
				OnPropertyChanged(UmsatzPropertyName)
			End If
		End Set
	End Property

	Public Property ZBed As Boolean
		Get
			Return _ZBed
		End Get
		Set(value As Boolean)
			If value <> _ZBed Then
				_ZBed = value
				OnPropertyChanged(ZBedPropertyName)
			End If
		End Set
	End Property

	Public Property ZBedDATEVNr As Integer
		Get
			Return _ZBedDatevNr
		End Get
		Set(value As Integer)
			' The backing field is spelled _ZBedDatevNr, while the property is ZBedDATEVNr.
			' Renames must touch the field, the property and the constant value separately.
			If value <> _ZBedDatevNr Then
				_ZBedDatevNr = value
				' This uses ZBedDatevNrPropertyName, whose value "ZBedDATEVNr" matches the
				' property name listeners see.
				OnPropertyChanged(ZBedDatevNrPropertyName)
			End If
		End Set
	End Property

	Public Property ZBedFrist As Integer
		Get
			Return _ZBedFrist
		End Get
		Set(value As Integer)
			If value <> _ZBedFrist Then
				_ZBedFrist = value
				OnPropertyChanged(ZBedFristPropertyName)
			End If
		End Set
	End Property

	Public Property ZBedSkonto As Double
		Get
			Return _ZBedSkonto
		End Get
		Set(value As Double)
			If value <> _ZBedSkonto Then
				_ZBedSkonto = value
				OnPropertyChanged(ZBedSkontoPropertyName)
			End If
		End Set
	End Property

	Public Property ZBedSkontoZeit As Integer
		Get
			Return _ZBedSkontoZeit
		End Get
		Set(value As Integer)
			If value <> _ZBedSkontoZeit Then
				_ZBedSkontoZeit = value
				OnPropertyChanged(ZBedSkontoZeitPropertyName)
			End If
		End Set
	End Property

	Public Property ZBedText As String
		Get
			Return _ZBedText
		End Get
		Set(value As String)
			' This setter uses the same 255 limit as LBedText; the literal must match
			' ZBedTextMaxLen.
			Dim b As String = Left(If(value, ""), 255)
			If Not String.Equals(b, _ZBedText) Then
				_ZBedText = b
				OnPropertyChanged(ZBedTextPropertyName)
			End If
		End Set
	End Property

	Public Property ZuAbschlag As Double
		Get
			Return _ZuAbschlag
		End Get
		Set(value As Double)
			' The last setter follows the Double pattern: assigning the current value again raises
			' nothing, and any other value, including a sign change, notifies.
			If value <> _ZuAbschlag Then
				_ZuAbschlag = value
				OnPropertyChanged(ZuAbschlagPropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
