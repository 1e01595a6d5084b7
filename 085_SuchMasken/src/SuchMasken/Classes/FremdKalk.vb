' Holds one row of the FremdKalk table: overhead and profit percentages with Nummer.
Namespace SuchMasken.Classes
	Public Class FremdKalk

		Public Property DefaultFremdgruppe As Boolean
		Public Property Gemeinkosten As Double
		Public Property Gewinn As Double
		Public Property Nummer As Integer

	End Class
End Namespace
