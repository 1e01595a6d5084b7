' Holds one supplier row of an article as a bindable object. Each property pairs a private field
' with a setter that normalises the incoming value, compares it with the stored one, and only then
' stores it and calls OnPropertyChanged from PropertyChangedBase. Every string field starts as ""
' and every string setter turns Nothing into "", so the string getters never return Nothing.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities

	''' <summary>
	''' A supplier's data for one article (table SArtik Lieferantendaten), with the columns of
	''' ArtikelLieferantendatenRepository's DBColumnMapping. Written for that repository, which is the
	''' only user; same pattern as Einfuegetexte: string setters map Nothing to an empty string, and
	''' PropertyChanged is raised only when the stored value really changes.
	''' </summary>
	Public Class ArtikelLieferantendaten
		Inherits PropertyChangedBase
		''' <summary>
		''' These initial values are what a new object reports before the repository fills it. They
		''' raise no event, because they are set on the fields and not through the setters.
		''' </summary>
		Private _ArtikelNr As String = ""
		Private _Zeile As Integer = 0
		Private _LieferantenNr As String = ""
		Private _LieferantName As String = ""
		Private _BestellNr As String = ""
		Private _Rabattgruppe As String = ""
		Private _Rabatt As Double = 0
		Private _NettoEK As Double = 0
		''' <summary>
		''' This is the only nullable field. Nothing stands for a missing change date and is kept as
		''' such.
		''' </summary>
		Private _Änderung As Date? = Nothing
		Private _Bemerkung As String = ""
		Private _StandardLieferant As Boolean = False

		Public Property ArtikelNr As String
			Get
				Return _ArtikelNr
			End Get
			Set(value As String)
				Dim newValue As String = If(value, "")
				' String.Equals is an ordinal, case-sensitive comparison here, so changing "a1" to
				' "A1" counts as a change and raises the event. Nothing over "" does not, because
				' it was already mapped to "".
				If String.Equals(newValue, _ArtikelNr) Then Return
				_ArtikelNr = newValue
				' The event names are string literals, so renaming a property means changing its
				' literal too, or listeners keyed on the name stop being notified.
				OnPropertyChanged("ArtikelNr")
			End Set
		End Property

		Public Property Zeile As Integer
			Get
				Return _Zeile
			End Get
			Set(value As Integer)
				Dim newValue As Integer = value
				If newValue = _Zeile Then Return
				_Zeile = newValue
				OnPropertyChanged("Zeile")
			End Set
		End Property

		Public Property LieferantenNr As String
			Get
				Return _LieferantenNr
			End Get
			Set(value As String)
				Dim newValue As String = If(value, "")
				If String.Equals(newValue, _LieferantenNr) Then Return
				_LieferantenNr = newValue
				OnPropertyChanged("LieferantenNr")
			End Set
		End Property

		Public Property LieferantName As String
			Get
				Return _LieferantName
			End Get
			Set(value As String)
				Dim newValue As String = If(value, "")
				If String.Equals(newValue, _LieferantName) Then Return
				_LieferantName = newValue
				OnPropertyChanged("LieferantName")
			End Set
		End Property

		Public Property BestellNr As String
			Get
				Return _BestellNr
			End Get
			Set(value As String)
				Dim newValue As String = If(value, "")
				If String.Equals(newValue, _BestellNr) Then Return
				_BestellNr = newValue
				OnPropertyChanged("BestellNr")
			End Set
		End Property

		Public Property Rabattgruppe As String
			Get
				Return _Rabattgruppe
			End Get
			Set(value As String)
				Dim newValue As String = If(value, "")
				If String.Equals(newValue, _Rabattgruppe) Then Return
				_Rabattgruppe = newValue
				OnPropertyChanged("Rabattgruppe")
			End Set
		End Property

		Public Property Rabatt As Double
			Get
				Return _Rabatt
			End Get
			Set(value As Double)
				Dim newValue As Double = value
				If newValue = _Rabatt Then Return
				_Rabatt = newValue
				OnPropertyChanged("Rabatt")
			End Set
		End Property

		Public Property NettoEK As Double
			Get
				Return _NettoEK
			End Get
			Set(value As Double)
				Dim newValue As Double = value
				If newValue = _NettoEK Then Return
				_NettoEK = newValue
				OnPropertyChanged("NettoEK")
			End Set
		End Property

		Public Property Änderung As Date?
			Get
				Return _Änderung
			End Get
			Set(value As Date?)
				Dim newValue As Date? = value
				' Nullable.Equals treats two Nothing values as equal and Nothing against a date as
				' different. Clearing a set date therefore raises the event once, and clearing it
				' again raises none.
				If Nullable.Equals(newValue, _Änderung) Then Return
				_Änderung = newValue
				OnPropertyChanged("Änderung")
			End Set
		End Property

		Public Property Bemerkung As String
			Get
				Return _Bemerkung
			End Get
			Set(value As String)
				Dim newValue As String = If(value, "")
				If String.Equals(newValue, _Bemerkung) Then Return
				_Bemerkung = newValue
				OnPropertyChanged("Bemerkung")
			End Set
		End Property

		Public Property StandardLieferant As Boolean
			Get
				Return _StandardLieferant
			End Get
			Set(value As Boolean)
				Dim newValue As Boolean = value
				If newValue = _StandardLieferant Then Return
				_StandardLieferant = newValue
				OnPropertyChanged("StandardLieferant")
			End Set
		End Property

	End Class

End Namespace
