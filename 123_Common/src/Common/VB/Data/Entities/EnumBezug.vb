' Each member carries an explicit number, 0 to 4, independent of order.
Namespace Common.VB.Data.Entities
Public Enum EnumBezug
	Projekt = 0
	Reparatur = 1
	Artikel = 2
	Leistung = 3
	Firma = 4
End Enum
End Namespace
