' Holds a payment term as five numeric values and one text, and raises the inherited
' OnPropertyChanged with the matching name constant whenever a setter changes a value. Every
' setter compares first, so assigning an equal value changes neither state nor listeners.
Namespace Common.VB.Data.Entities
''' <summary>
''' Payment term. As in FIBU, each setter stores and notifies only on an actual change.
''' </summary>
Public Class Zahlungsbedingung
	Inherits Classes.PropertyChangedBase

	''' <summary>
	''' The setters pass these names to OnPropertyChanged, so listeners can match against the
	''' constants rather than literal strings.
	''' </summary>
	Public Const DATEVNummerPropertyName As String = "DATEVNummer"
	Public Const NummerPropertyName As String = "Nummer"
	Public Const SkontoPropertyName As String = "Skonto"
	Public Const TextMaxLen As Integer = 255
	Public Const TextPropertyName As String = "Text"
	Public Const Zeitraum1PropertyName As String = "Zeitraum1"
	Public Const Zeitraum2PropertyName As String = "Zeitraum2"

	Private _DATEVNummer As Integer = 0
	Private _Nummer As Integer = 0
	Private _Skonto As Double = 0
	''' <summary>
	''' Starts as "", so assigning Nothing or "" to a new instance stores nothing and raises no
	''' notification.
	''' </summary>
	Private _Text As String = ""
	Private _Zeitraum1 As Integer = 0
	Private _Zeitraum2 As Integer = 0

	Public Property DATEVNummer As Integer
		Get
			Return _DATEVNummer
		End Get
		Set(value As Integer)
			If value <> _DATEVNummer Then
				_DATEVNummer = value
				OnPropertyChanged(DATEVNummerPropertyName)
			End If
		End Set
	End Property

	Public Property Nummer As Integer
		Get
			Return _Nummer
		End Get
		Set(value As Integer)
			If value <> _Nummer Then
				_Nummer = value
				OnPropertyChanged(NummerPropertyName)
			End If
		End Set
	End Property

	Public Property Skonto As Double
		Get
			Return _Skonto
		End Get
		Set(value As Double)
			' This is an exact Double comparison: 2.0 followed by 2.0 raises nothing, while 2.0
			' followed by 2.0000001 stores and notifies.
			If value <> _Skonto Then
				_Skonto = value
				OnPropertyChanged(SkontoPropertyName)
			End If
		End Set
	End Property

	Public Property Text As String
		Get
			Return _Text
		End Get
		Set(value As String)
			' Cut to TextMaxLen (255) characters, with Nothing stored as "". The comparison runs
			' on the cut value, so characters past the 255th never trigger a change.
			Dim b As String = Left(If(value, ""), TextMaxLen)
			' String.Equals compares ordinally and case-sensitively, so changing "net" to "Net"
			' counts as a change.
			If Not String.Equals(b, _Text) Then
				_Text = b
				OnPropertyChanged(TextPropertyName)
			End If
		End Set
	End Property

	Public Property Zeitraum1 As Integer
		Get
			Return _Zeitraum1
		End Get
		Set(value As Integer)
			If value <> _Zeitraum1 Then
				_Zeitraum1 = value
				OnPropertyChanged(Zeitraum1PropertyName)
			End If
		End Set
	End Property

	Public Property Zeitraum2 As Integer
		Get
			Return _Zeitraum2
		End Get
		Set(value As Integer)
			If value <> _Zeitraum2 Then
				_Zeitraum2 = value
				OnPropertyChanged(Zeitraum2PropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
