''' <summary>
''' Kinds of address; Undefined is -1, so an unset variable of this type defaults to Manuell (0).
''' </summary>
Public Enum EnumAdressArt
	Undefined = -1
	Manuell = 0
	Kunde = 1
	Interessent = 2
	Lieferant = 3
	Architekt = 4
	Sonstige = 5
End Enum
