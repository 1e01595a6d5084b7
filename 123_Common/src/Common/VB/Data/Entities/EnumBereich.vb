' Each member carries an explicit number, 0 to 4, independent of order.
Namespace Common.VB.Data.Entities
Public Enum EnumBereich
	Projekt = 0
	ProjektPositionen = 1
	Reparatur = 2
	ArtikelLeistungen = 3
	Tagesplanung = 4
End Enum
End Namespace
