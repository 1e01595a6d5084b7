' Holds planning settings on top of EinstellungenBase, where every settable property compares the
' new value first and only then stores it and raises OnPropertyChanged with its matching name
' constant. AnsichtDefault and AnsichtDefaultEnum are two views of one shared field.
' AnsichtDefault exposes it as a one-letter code, and AnsichtDefaultEnum exposes it as the enum.
' Because of that, a change through either property raises change notifications for both names.
Imports Common.VB.Data.Entities
Imports System.ComponentModel


Namespace Common.VB.Data.Entities
Public Class XBZPEinstellungen
	Inherits EinstellungenBase

	''' <summary>
	''' These one-letter codes are the string form of the view. Only "K" maps to Kolonnenplanung,
	''' and any other value, including Nothing, maps to Standard.
	''' </summary>
	Private Const PLANUNGSANSICHT_KOLONNENPLANUNG As String = "K"
	Private Const PLANUNGSANSICHT_STANDARD As String = "S"

	''' <summary>
	''' The Description attributes hold the display text for each view value.
	''' </summary>
	Enum EnumPlanungsAnsicht
		<Description("Standard-Planung")> [Standard]
		<Description("Kolonnen-Planung")> [Kolonnenplanung]
	End Enum

	#Region "Properties"

	''' <summary>
	''' This is the single backing field for both AnsichtDefault and AnsichtDefaultEnum. With the
	''' Standard default, AnsichtDefault first reads "S".
	''' </summary>
	Private _AnsichtDefaultEnum As EnumPlanungsAnsicht = EnumPlanungsAnsicht.Standard
	Public Property AnsichtDefault() As String
		Get
			' The enum is turned back into its code. Kolonnenplanung gives "K", and every other
			' enum value gives "S".
			Return If(_AnsichtDefaultEnum = EnumPlanungsAnsicht.Kolonnenplanung, PLANUNGSANSICHT_KOLONNENPLANUNG, PLANUNGSANSICHT_STANDARD)
		End Get
		Set(value As String)
			' Unknown codes are not rejected. For example, setting "X" stores Standard.
			Dim neueAnsicht As EnumPlanungsAnsicht = If(value = PLANUNGSANSICHT_KOLONNENPLANUNG, EnumPlanungsAnsicht.Kolonnenplanung, EnumPlanungsAnsicht.Standard)
			' Leaving before notifying means a code that resolves to the current view raises no
			' event. For example, "X" while Standard is already set does nothing.
			If neueAnsicht = _AnsichtDefaultEnum Then Exit Property
			_AnsichtDefaultEnum = neueAnsicht
			' Both names are raised because both properties read the same field, so bindings to
			' either one must refresh.
			OnPropertyChanged(AnsichtDefaultPropertyName)
			OnPropertyChanged(AnsichtDefaultEnumPropertyName)
		End Set
	End Property
	''' <summary>
	''' The name constants are the strings passed to OnPropertyChanged, so each one must stay equal
	''' to its property name.
	''' </summary>
	Public Const AnsichtDefaultPropertyName As String = "AnsichtDefault"
	Public Property AnsichtDefaultEnum() As EnumPlanungsAnsicht
		Get
			Return Me._AnsichtDefaultEnum
		End Get
		Set(value As EnumPlanungsAnsicht)
			' The equality check stops repeated notifications when the same view is assigned
			' again.
			If value = Me._AnsichtDefaultEnum Then Exit Property
			Me._AnsichtDefaultEnum = value
			Me.OnPropertyChanged(AnsichtDefaultEnumPropertyName)
			' The string property is notified too, since its "K"/"S" value is derived from this
			' field.
			Me.OnPropertyChanged(AnsichtDefaultPropertyName)
		End Set
	End Property
	Public Const AnsichtDefaultEnumPropertyName As String = "AnsichtDefaultEnum"

	Private _AnsichtKolonnenplanungSuchbegriff As Boolean = False
	Public Property AnsichtKolonnenplanungSuchbegriff() As Boolean
		Get
			Return Me._AnsichtKolonnenplanungSuchbegriff
		End Get
		Set(value As Boolean)
			If value = _AnsichtKolonnenplanungSuchbegriff Then Exit Property
			Me._AnsichtKolonnenplanungSuchbegriff = value
			OnPropertyChanged(AnsichtKolonnenplanungSuchbegriffPropertyName)
		End Set
	End Property
	Public Const AnsichtKolonnenplanungSuchbegriffPropertyName As String = "AnsichtKolonnenplanungSuchbegriff"


	Private _AnsichtStandardKolonne As Boolean = False
	Public Property AnsichtStandardKolonne() As Boolean
		Get
			Return Me._AnsichtStandardKolonne
		End Get
		Set(value As Boolean)
			If value = _AnsichtStandardKolonne Then Exit Property
			Me._AnsichtStandardKolonne = value
			OnPropertyChanged(AnsichtStandardKolonnePropertyName)
		End Set
	End Property
	Public Const AnsichtStandardKolonnePropertyName As String = "AnsichtStandardKolonne"

	Private _AnsichtStandardRechnung As Boolean = False
	Public Property AnsichtStandardRechnung() As Boolean
		Get
			Return Me._AnsichtStandardRechnung
		End Get
		Set(value As Boolean)
			If value = _AnsichtStandardRechnung Then Exit Property
			Me._AnsichtStandardRechnung = value
			OnPropertyChanged(AnsichtStandardRechnungPropertyName)
		End Set
	End Property
	Public Const AnsichtStandardRechnungPropertyName As String = "AnsichtStandardRechnung"


	''' <summary>
	''' No range is checked, so any Integer is accepted. The three thresholds start at 60, 80 and
	''' 80.
	''' </summary>
	Private _AuslastungWert1 As Integer = 60
	Public Property AuslastungWert1() As Integer
		Get
			Return Me._AuslastungWert1
		End Get
		Set(value As Integer)
			If value = _AuslastungWert1 Then Exit Property
			Me._AuslastungWert1 = value
			OnPropertyChanged(AuslastungWert1PropertyName)
		End Set
	End Property
	Public Const AuslastungWert1PropertyName As String = "AuslastungWert1"


	Private _AuslastungWert2 As Integer = 80
	Public Property AuslastungWert2() As Integer
		Get
			Return Me._AuslastungWert2
		End Get
		Set(value As Integer)
			If value = _AuslastungWert2 Then Exit Property
			Me._AuslastungWert2 = value
			OnPropertyChanged(AuslastungWert2PropertyName)
		End Set
	End Property
	Public Const AuslastungWert2PropertyName As String = "AuslastungWert2"

	Private _AuslastungWert3 As Integer = 80
	Public Property AuslastungWert3() As Integer
		Get
			Return Me._AuslastungWert3
		End Get
		Set(value As Integer)
			If value = _AuslastungWert3 Then Exit Property
			Me._AuslastungWert3 = value
			OnPropertyChanged(AuslastungWert3PropertyName)
		End Set
	End Property
	Public Const AuslastungWert3PropertyName As String = "AuslastungWert3"

	''' <summary>
	''' Only the reference is read-only. Entries added or removed through the returned dictionary
	''' raise no notification, and nothing in this class raises BauleiterFarbenPropertyName.
	''' </summary>
	Private _BauleiterFarben As New System.Collections.Generic.Dictionary(Of String, String)
	Public ReadOnly Property BauleiterFarben() As System.Collections.Generic.Dictionary(Of String, String)
		Get
			Return Me._BauleiterFarben
		End Get
	End Property
	Public Const BauleiterFarbenPropertyName As String = "BauleiterFarben"


	''' <summary>
	''' The default is 10, and like the other values it is accepted without bounds checking.
	''' </summary>
	Private _MitarbeiterAnzahlDefault As Integer = 10
	Public Property MitarbeiterAnzahlDefault() As Integer
		Get
			Return Me._MitarbeiterAnzahlDefault
		End Get
		Set(value As Integer)
			If value = _MitarbeiterAnzahlDefault Then Exit Property
			Me._MitarbeiterAnzahlDefault = value
			OnPropertyChanged(MitarbeiterAnzahlDefaultPropertyName)
		End Set
	End Property
	Public Const MitarbeiterAnzahlDefaultPropertyName As String = "MitarbeiterAnzahlDefault"

	Private _SamstagArbeit As Boolean = False
	Public Property SamstagArbeit() As Boolean
		Get
			Return Me._SamstagArbeit
		End Get
		Set(value As Boolean)
			If value = _SamstagArbeit Then Exit Property
			Me._SamstagArbeit = value
			OnPropertyChanged(SamstagArbeitPropertyName)
		End Set
	End Property
	Public Const SamstagArbeitPropertyName As String = "SamstagArbeit"

	''' <summary>
	''' With no initializer, this and GerüstVerlängern start at 0.
	''' </summary>
	Private _GerüstStichtagPrüfung As Integer
	Public Property GerüstStichtagPrüfung() As Integer
		Get
			Return Me._GerüstStichtagPrüfung
		End Get
		Set(value As Integer)
			If value = _GerüstStichtagPrüfung Then Exit Property
			Me._GerüstStichtagPrüfung = value
			OnPropertyChanged(GerüstStichtagPrüfungPropertyName)
		End Set
	End Property
	Public Const GerüstStichtagPrüfungPropertyName As String = "GerüstStichtagPrüfung"

	Private _GerüstVerlängern As Integer
	Public Property GerüstVerlängern() As Integer
		Get
			Return Me._GerüstVerlängern
		End Get
		Set(value As Integer)
			If value = _GerüstVerlängern Then Exit Property
			Me._GerüstVerlängern = value
			OnPropertyChanged(GerüstVerlängernPropertyName)
		End Set
	End Property
	Public Const GerüstVerlängernPropertyName As String = "GerüstVerlängern"


#End Region ' Properties

End Class
End Namespace
