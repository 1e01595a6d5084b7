' A list of Buchung built on ListeBase that totals the outstanding amounts of dunning entries and
' serializes its entries to one XML element.
Namespace Classes
	Public Class Buchungen
		Inherits ListeBase(Of Buchung)

		Public Sub New()
		End Sub

		Public ReadOnly Property SummeMahnungen As Double
			Get
				Dim resultValue As Double = 0.0
				' Berechne Summer aller MAHNUNGEN in Buchungsliste
				For Each Buchung As Buchung In Liste.ToList
					' Sums Ausstand rather than Betrag and skips Gewährleistung entries; an empty
					' list gives 0.
					If Buchung.Buchungsart = Buchung.eBuchungsart.Mahnung Then
						resultValue += Buchung.Ausstand
					End If
				Next

				Return resultValue
			End Get
		End Property

		Public Function ToXElem(ByVal Optional pstrElemName As String = "Buchungen") As XElement
			Dim res As New XElement(pstrElemName)
			SortierteListe.ForEach(Sub(o) res.Add(o.ToXElem))
			Return res
		End Function

	End Class

End Namespace
