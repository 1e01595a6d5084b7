' Holds one visit report, implements IBesuchsbericht, and raises a change notification from each
' setter. Nothing becomes an empty string, and AngelegtVon, BearbeitetVon and the project number
' are cut to their MaxLen. A setter stores the value and calls OnPropertyChanged only when the new
' value differs from the stored one. The properties are independent: no setter touches another
' property's field, and RecordNr is the one property not mapped to the interface.
Namespace Common.VB.Data.Entities
Public Class PrjBesuchsbericht
    Inherits Classes.PropertyChangedBase
    Implements IBesuchsbericht

	Public Const AngelegtAmPropertyName As String = "AngelegtAm"
	Private _AngelegtAm As Date? = Nothing
	Property AngelegtAm As Date? Implements IBesuchsbericht.AngelegtAm
		Set(value As Date?)
			' When either date is Nothing, the = yields Nothing and If treats that as False, so
			' clearing a date that is already empty still raises the event. Return and Exit
			' Property have the same effect in these setters.
			If value = _AngelegtAm Then Return
			_AngelegtAm = value
			OnPropertyChanged(AngelegtAmPropertyName) 
		End Set
		Get
			Return _AngelegtAm
		End Get
	End Property


	Public Const AngelegtVonPropertyName As String = "AngelegtVon"
	Public Const AngelegtVonMaxLen As Integer = 100
	''' <summary>
	''' The value is cut with Left to 100 characters, so a 120-character name keeps its first 100
	''' and the caller sees a shortened value instead of an error.
	''' </summary>
	Private _AngelegtVon As String = ""
	Property AngelegtVon As String Implements IBesuchsbericht.AngelegtVon
		Set(value As String)
			Dim tmp = Left(If(value, ""), AngelegtVonMaxLen)
			If String.Equals(tmp, _AngelegtVon) Then Return
			_AngelegtVon = tmp
			OnPropertyChanged(AngelegtVonPropertyName) 
		End Set
		Get
			Return _AngelegtVon
		End Get
	End Property

	Public Const MitarbeiterPropertyName As String = "Mitarbeiter"
	''' <summary>
	''' Mitarbeiter, Information and Notizen have no MaxLen: only Nothing is replaced, and text of
	''' any length is stored.
	''' </summary>
	Private _Mitarbeiter As String = ""
	Property Mitarbeiter As String Implements IBesuchsbericht.Mitarbeiter
		Set(value As String)
			Dim tmp = If(value, "")
			If String.Equals(tmp, _Mitarbeiter) Then Return
			_Mitarbeiter = tmp
			OnPropertyChanged(MitarbeiterPropertyName) 
		End Set
		Get
			Return _Mitarbeiter
		End Get
	End Property

	Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
	Private _BearbeitetAm As Date? = Nothing
	Property BearbeitetAm As Date? Implements IBesuchsbericht.BearbeitetAm
		Set(value As Date?)
			If value = _BearbeitetAm Then Return
			_BearbeitetAm = value
			OnPropertyChanged(BearbeitetAmPropertyName) 
		End Set
		Get
			Return _BearbeitetAm
		End Get
	End Property


	Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
	Public Const BearbeitetVonMaxLen As Integer = 100
	Private _BearbeitetVon As String = ""
	Property BearbeitetVon As String Implements IBesuchsbericht.BearbeitetVon
		Set(value As String)
			Dim tmp = Left(If(value, ""), BearbeitetVonMaxLen)
			If String.Equals(tmp, _BearbeitetVon) Then Return
			_BearbeitetVon = tmp
			OnPropertyChanged(BearbeitetVonPropertyName) 
		End Set
		Get
			Return _BearbeitetVon
		End Get
	End Property

	Public Const ErfassungsdatumPropertyName As String = "Erfassungsdatum"
	Private _Erfassungsdatum As Date? = Nothing
	Property Erfassungsdatum As Date? Implements IBesuchsbericht.Erfassungsdatum
		Set(value As Date?)
			If value = _Erfassungsdatum Then Return
			_Erfassungsdatum = value
			OnPropertyChanged(ErfassungsdatumPropertyName) 
		End Set
		Get
			Return _Erfassungsdatum
		End Get
	End Property


	Public Const InformationPropertyName As String = "Information"
	Private _Information As String = ""
	Property Information As String Implements IBesuchsbericht.Information
		Set(value As String)
			Dim tmp = If(value, "")
			If String.Equals(tmp, _Information) Then Return
			_Information = tmp
			OnPropertyChanged(InformationPropertyName) 
		End Set
		Get
			Return _Information
		End Get
	End Property

	Public Const NotizenPropertyName As String = "Notizen"
	Private _Notizen As String = ""
	Property Notizen As String Implements IBesuchsbericht.Notizen
		Set(value As String)
			Dim tmp = If(value, "")
			If String.Equals(tmp, _Notizen) Then Return
			_Notizen = tmp
			OnPropertyChanged(NotizenPropertyName) 
		End Set
		Get
			Return _Notizen
		End Get
	End Property


	Public Const NurUebernahmePropertyName As String = "NurUebernahme"
	Private _NurUebernahme As Boolean = False
	Property NurUebernahme As Boolean Implements IBesuchsbericht.NurUebernahme
		Set(value As Boolean)			
			If value = _NurUebernahme Then Exit Property
			_NurUebernahme = value
			OnPropertyChanged(NurUebernahmePropertyName) 
		End Set
		Get
			Return _NurUebernahme
		End Get
	End Property

	''' <summary>
	''' PrjRepNr stores into _PrjNr and announces both the names "PrjNr" and "PrjRepNr", so listeners
	''' may watch either name.
	''' </summary>
	Public Const PrjNrPropertyName As String = "PrjNr"
	Public Const PrjNrMaxLen As Integer = 8
	Private _PrjNr As String = ""
	Property PrjRepNr As String Implements IBesuchsbericht.PrjRepNr
		Set(value As String)
			' Truncation to 8 characters happens before the comparison. For example, "123456789"
			' becomes "12345678", and if that value is already stored, no event is raised.
			Dim tmp = Left(If(value, ""), PrjNrMaxLen)
			If String.Equals(tmp, _PrjNr) Then Return
			_PrjNr = tmp
			OnPropertyChanged(PrjNrPropertyName) 
			' PrjRepNr has no name constant of its own, so this second notification passes the
			' literal, which has to be kept in step with the property name.
			OnPropertyChanged("PrjRepNr")
		End Set
		Get
			Return _PrjNr
		End Get
	End Property


	Public Const RecordNrPropertyName As String = "RecordNr"
	Private _RecordNr As Integer = 0
	''' <summary>
	''' RecordNr is not part of IBesuchsbericht, unlike every other property of this class, so it
	''' can be reached only through the class type.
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


	Public Const TerminDatumPropertyName As String = "TerminDatum"
	''' <summary>
	''' TerminDatum and TerminUhrzeit are two separate nullable dates, and the class neither
	''' combines them nor checks one against the other.
	''' </summary>
	Private _TerminDatum As Date? = Nothing
	Property TerminDatum As Date? Implements IBesuchsbericht.TerminDatum
		Set(value As Date?)
			If value = _TerminDatum Then Return
			_TerminDatum = value
			OnPropertyChanged(TerminDatumPropertyName) 
		End Set
		Get
			Return _TerminDatum
		End Get
	End Property


	Public Const TerminUhrzeitPropertyName As String = "TerminUhrzeit"
	Private _TerminUhrzeit As Date? = Nothing
	Property TerminUhrzeit As Date? Implements IBesuchsbericht.TerminUhrzeit
		Set(value As Date?)
			If value = _TerminUhrzeit Then Return
			_TerminUhrzeit = value
			OnPropertyChanged(TerminUhrzeitPropertyName) 
		End Set
		Get
			Return _TerminUhrzeit
		End Get
	End Property


End Class
End Namespace
