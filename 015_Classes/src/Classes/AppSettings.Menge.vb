Namespace Classes
''' <summary>
''' The part of the settings that only the drone survey adds to those of KalkWerteKopieren.
''' </summary>
Partial Public Class AppSettings

	''' <summary>
	''' "IST" or "SOLL": the quantity of the chosen positions that the summed drone values are written to.
	''' </summary>
	Public Property Menge As String

End Class
End Namespace
