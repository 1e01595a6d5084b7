' Holds one settings record: a setting name, its value, a user id, a record number, and who
' changed it and when. Each setter first normalises its input. Nothing becomes "", and the user id
' and changer text are also cut to their MaxLen. The setter then compares the result with the
' stored field and, only on a real change, stores it and passes the matching name constant to
' OnPropertyChanged. Reassigning an equal value therefore raises nothing.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class Einstellung
	Inherits PropertyChangedBase

    Public Const EinstellungPropertyName As String = "Einstellung"
	Public Const GeändertWannPropertyName As String = "GeändertWann"
	''' <summary>
	''' Limits the setters apply with Left. For example, a 120-character input keeps only its first
	''' 100 characters.
	''' </summary>
	Public Const GeändertWerMaxLen As Integer = 100
	Public Const GeändertWerPropertyName As String = "GeändertWer"
	Public Const RecordNrPropertyName As String = "RecordNr"
	Public Const UserIDMaxLen As Integer = 100
	Public Const UserIDPropertyName As String = "UserID"
	Public Const WertPropertyName As String = "Wert"

	Private _Einstellung As String = ""
	Private _GeändertWann As Date? = Nothing
	Private _GeändertWer As String = ""
	Private _RecordNr As Integer = 0
	Private _UserID As String = ""
	Private _Wert As String = ""

	Public Property Einstellung() As String
		Get
			Return _Einstellung
		End Get
		Set(ByVal value As String)
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _Einstellung) Then
				_Einstellung = newValue
				OnPropertyChanged(EinstellungPropertyName)
			End If
		End Set
	End Property

	Public Property GeändertWann() As Date?
		Get
			Return _GeändertWann
		End Get
		Set(ByVal value As Date?)
			' If either side is Nothing, the lifted "=" yields Nothing and GetValueOrDefault turns
			' that into False. So the field is assigned and OnPropertyChanged is called even when
			' Nothing replaces Nothing, unlike the Nullable.Equals check used elsewhere.
			If Not (value = _GeändertWann).GetValueOrDefault() Then
				_GeändertWann = value
				OnPropertyChanged(GeändertWannPropertyName)
			End If
		End Set
	End Property

	Public Property GeändertWer() As String
		Get
			Return _GeändertWer
		End Get
		Set(ByVal value As String)
			' Truncation happens before the comparison, so two inputs that share their first 100
			' characters count as equal and the second raises no notification.
			Dim newValue As String = Left(If(value, ""), GeändertWerMaxLen)
			If Not String.Equals(newValue, _GeändertWer) Then
				_GeändertWer = newValue
				OnPropertyChanged(GeändertWerPropertyName)
			End If
		End Set
	End Property

	Public Property RecordNr() As Integer
		Get
			Return _RecordNr
		End Get
		Set(ByVal value As Integer)
			If value <> _RecordNr Then
				_RecordNr = value
				OnPropertyChanged(RecordNrPropertyName)
			End If
		End Set
	End Property

	Public Property UserID() As String
		Get
			Return _UserID
		End Get
		Set(ByVal value As String)
			Dim newValue As String = Left(If(value, ""), UserIDMaxLen)
			If Not String.Equals(newValue, _UserID) Then
				_UserID = newValue
				OnPropertyChanged(UserIDPropertyName)
			End If
		End Set
	End Property

	Public Property Wert() As String
		Get
			Return _Wert
		End Get
		Set(ByVal value As String)
			' The value has no length cap. String.Equals compares ordinally, so a change in letter
			' case alone counts as a change.
			Dim newValue As String = If(value, "")
			If Not String.Equals(newValue, _Wert) Then
				_Wert = newValue
				OnPropertyChanged(WertPropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
