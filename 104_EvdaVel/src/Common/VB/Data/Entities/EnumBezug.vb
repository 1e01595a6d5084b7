' Enumerates five reference kinds, implicitly numbered from Projekt 0 to Firma 4.
Namespace Common.VB.Data.Entities
Public Enum EnumBezug
	Projekt
	Reparatur
	Artikel
    Leistung
    Firma
End Enum
End Namespace
