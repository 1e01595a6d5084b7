' Holds one configuration row and raises change notifications for its properties. Each setter
' first normalizes the input: Nothing becomes an empty string, and texts that have a MaxLen
' constant are cut with Left. It then returns early when the value is unchanged; otherwise it
' stores the value and calls OnPropertyChanged with the matching name constant. Bereich and
' Datentyp each have a string property and an enum property that share one enum field, so a change
' made through either one announces both names. The string properties take only text that
' Enum.TryParse can convert, and the public MaxLen constants give callers the same limits that the
' setters apply.
Namespace Common.VB.Data.Entities
Public Class InfoDBKonfig
	Inherits Classes.PropertyChangedBase

	Public Const AuswahlfelderPropertyName As String = "Auswahlfelder"
	''' <summary>
	''' This field has no length limit: only Nothing is replaced, and text of any length is kept.
	''' The comparison is ordinal, so "a" and "A" count as different and the event is raised.
	''' </summary>
	Private _Auswahlfelder As String = ""
	Property Auswahlfelder As String
		Set(value As String)
			Dim tmp = If(value, "")
			If String.Equals(tmp, _Auswahlfelder) Then Return
			_Auswahlfelder = tmp
			OnPropertyChanged(AuswahlfelderPropertyName) 
		End Set
		Get
			Return _Auswahlfelder
		End Get
	End Property

	Public Const BereichPropertyName As String = "Bereich"
	''' <summary>
	''' The limit applies before parsing: a 60-character string is cut to its first 50 characters
	''' and only then handed to TryParse.
	''' </summary>
	Public Const BereichMaxLen As Integer = 50
	Public Const BereichEnumPropertyName As String = "BereichEnum"
	''' <summary>
	''' Bereich and BereichEnum share this single field and there is no separate string field, so
	''' the two properties cannot disagree.
	''' </summary>
	Private _BereichEnum As EnumInfoDBBereich = EnumInfoDBBereich.KundenInteressenten
	Property Bereich As String
		Set(value As String)
			Dim tmp = Left(If(value, ""), BereichMaxLen)
			' This is an ordinal comparison with the current enum name, so only an exact-case
			' match returns early. For example, when KundenInteressenten is stored, setting
			' "kundeninteressenten" passes this check and parses to the same member. The setter
			' stores it again and still raises both notifications.
			If String.Equals(tmp, _BereichEnum.ToString) Then Return
			' This TryParse overload ignores case and also accepts numeric text. When parsing
			' fails the field keeps its value and no events fire.
			Dim parsedBereich As EnumInfoDBBereich
			If Not System.Enum.TryParse(tmp, True, parsedBereich) Then Return
			_BereichEnum = parsedBereich
			' Both names are announced because one stored enum backs two properties, so a listener
			' on either property is notified.
			OnPropertyChanged(BereichPropertyName)
			OnPropertyChanged(BereichEnumPropertyName)
		End Set
		Get
			Return _BereichEnum.ToString
		End Get
	End Property
	Property BereichEnum As EnumInfoDBBereich
		Set(value As EnumInfoDBBereich)
			If value = _BereichEnum Then Exit Property
			_BereichEnum = value
			OnPropertyChanged(BereichEnumPropertyName)
			OnPropertyChanged(BereichPropertyName)
		End Set
		Get
			Return _BereichEnum
		End Get
	End Property

	Public Const DatenfeldPropertyName As String = "Datenfeld"
	Public Const DatenfeldMaxLen As Integer = 100
	Private _Datenfeld As String = ""
	Property Datenfeld As String
		Set(value As String)
			Dim tmp = Left(If(value, ""), DatenfeldMaxLen)
			If String.Equals(tmp, _Datenfeld) Then Return
			_Datenfeld = tmp
			OnPropertyChanged(DatenfeldPropertyName) 
		End Set
		Get
			Return _Datenfeld
		End Get
	End Property

	Public Const DatentypPropertyName As String = "Datentyp"
	Public Const DatentypMaxLen As Integer = 50
	Public Const DatentypEnumPropertyName As String = "DatentypEnum"
	''' <summary>
	''' Datentyp and DatentypEnum read and write this one field, in the same way as Bereich, and the
	''' field starts as Text.
	''' </summary>
	Private _DatentypEnum As EnumInfoDBDatentyp = EnumInfoDBDatentyp.Text

	Property Datentyp As String
		Set(value As String)
			Dim tmp = Left(If(value, ""), DatentypMaxLen)
			' As with Bereich, the early return is case-sensitive while TryParse ignores case. A
			' variant of the current name that differs only in case therefore stores the same
			' value again and raises both events.
			If String.Equals(tmp, _DatentypEnum.ToString) Then Return
			Dim parsedDatentyp As EnumInfoDBDatentyp
			If Not System.Enum.TryParse(tmp, True, parsedDatentyp) Then Return
			_DatentypEnum = parsedDatentyp
			OnPropertyChanged(DatentypPropertyName)
			OnPropertyChanged(DatentypEnumPropertyName)
		End Set
		Get
			Return _DatentypEnum.ToString
		End Get
	End Property

	Property DatentypEnum As EnumInfoDBDatentyp
		Set(value As EnumInfoDBDatentyp)
			If value = _DatentypEnum Then Exit Property
			_DatentypEnum = value
			OnPropertyChanged(DatentypEnumPropertyName)
			OnPropertyChanged(DatentypPropertyName)
		End Set
		Get
			Return _DatentypEnum
		End Get
	End Property


	Public Const DruckfeldPropertyName As String = "Druckfeld"
	Public Const DruckfeldMaxLen As Integer = 100
	Private _Druckfeld As String = ""
	Property Druckfeld As String
		Set(value As String)
			Dim tmp = Left(If(value, ""), DruckfeldMaxLen)
			If String.Equals(tmp, _Druckfeld) Then Return
			_Druckfeld = tmp
			OnPropertyChanged(DruckfeldPropertyName) 
		End Set
		Get
			Return _Druckfeld
		End Get
	End Property

	Public Const GelöschtPropertyName As String = "Gelöscht"
	Private _Gelöscht As Boolean = False
	Property Gelöscht As Boolean
		Set(value As Boolean)			
			If value = _Gelöscht Then Exit Property
			_Gelöscht = value
			OnPropertyChanged(GelöschtPropertyName) 
		End Set
		Get
			Return _Gelöscht
		End Get
	End Property


	Public Const GeändertWannPropertyName As String = "GeändertWann"
	Private _GeändertWann As Date? = Nothing
	Property GeändertWann As Date?
		Set(value As Date?)
			' When either side is Nothing, the nullable = yields Nothing, which If treats as
			' False. So assigning Nothing, or assigning a date to an empty field, always stores
			' the value and raises the event, even when the field already held Nothing.
			If value = _GeändertWann Then Exit Property
			_GeändertWann = value
			OnPropertyChanged(GeändertWannPropertyName) 
		End Set
		Get
			Return _GeändertWann
		End Get
	End Property


	Public Const GeändertWerPropertyName As String = "GeändertWer"
	Public Const GeändertWerMaxLen As Integer = 100
	Private _GeändertWer As String = ""
	Property GeändertWer As String
		Set(value As String)
			Dim tmp = Left(If(value, ""), GeändertWerMaxLen)
			If String.Equals(tmp, _GeändertWer) Then Return
			_GeändertWer = tmp
			OnPropertyChanged(GeändertWerPropertyName) 
		End Set
		Get
			Return _GeändertWer
		End Get
	End Property


	Public Const KonfigurationGUIDPropertyName As String = "KonfigurationGUID"
	''' <summary>
	''' A longer value is truncated, not rejected: a 36-character text keeps only its first 32
	''' characters.
	''' </summary>
	Public Const KonfigurationGUIDMaxLen As Integer = 32
	Private _KonfigurationGUID As String = ""
	Property KonfigurationGUID As String
		Set(value As String)
			Dim tmp = Left(If(value, ""), KonfigurationGUIDMaxLen)
			If String.Equals(tmp, _KonfigurationGUID) Then Return
			_KonfigurationGUID = tmp
			OnPropertyChanged(KonfigurationGUIDPropertyName) 
		End Set
		Get
			Return _KonfigurationGUID
		End Get
	End Property

	Public Const KopfzeilenfeldPropertyName As String = "Kopfzeilenfeld"
	Private _Kopfzeilenfeld As Boolean = False
	Property Kopfzeilenfeld As Boolean
		Set(value As Boolean)			
			If value = _Kopfzeilenfeld Then Exit Property
			_Kopfzeilenfeld = value
			OnPropertyChanged(KopfzeilenfeldPropertyName) 
		End Set
		Get
			Return _Kopfzeilenfeld
		End Get
	End Property

	Public Const PflichtfeldPropertyName As String = "Pflichtfeld"
	Private _Pflichtfeld As Boolean = False
	Property Pflichtfeld As Boolean
		Set(value As Boolean)			
			If value = _Pflichtfeld Then Exit Property
			_Pflichtfeld = value
			OnPropertyChanged(PflichtfeldPropertyName) 
		End Set
		Get
			Return _Pflichtfeld
		End Get
	End Property

	Public Const RecordNrPropertyName As String = "RecordNr"
	Private _RecordNr As Integer = 0
	''' <summary>
	''' None of the integer properties has a range check, so zero and negative values are stored as
	''' given.
	''' </summary>
	Property RecordNr As Integer
		Set(value As Integer)
			If value = _RecordNr Then Exit Property
			_RecordNr = value
			OnPropertyChanged(RecordNrPropertyName) 
		End Set
		Get
			Return _RecordNr
		End Get
	End Property


	Public Const ReihenfolgeNrPropertyName As String = "ReihenfolgeNr"
	Private _ReihenfolgeNr As Integer = 0
	Property ReihenfolgeNr As Integer
		Set(value As Integer)			
			If value = _ReihenfolgeNr Then Exit Property
			_ReihenfolgeNr = value
			OnPropertyChanged(ReihenfolgeNrPropertyName) 
		End Set
		Get
			Return _ReihenfolgeNr
		End Get
	End Property


	Public Const TextzeilenAnzahlPropertyName As String = "TextzeilenAnzahl"
	''' <summary>
	''' This field starts at 1, while the other integer fields start at 0, so setting 1 on a new
	''' instance changes nothing and raises no event.
	''' </summary>
	Private _TextzeilenAnzahl As Integer = 1
	Property TextzeilenAnzahl As Integer
		Set(value As Integer)			
			If value = _TextzeilenAnzahl Then Exit Property
			_TextzeilenAnzahl = value
			OnPropertyChanged(TextzeilenAnzahlPropertyName) 
		End Set
		Get
			Return _TextzeilenAnzahl
		End Get
	End Property

End Class
End Namespace
