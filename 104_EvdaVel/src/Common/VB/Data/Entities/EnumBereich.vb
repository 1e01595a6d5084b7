' Enumerates five areas with implicit values from Projekt 0 to Tagesplanung 4.
Namespace Common.VB.Data.Entities
Public Enum EnumBereich
	Projekt
	ProjektPositionen
	Reparatur
	ArtikelLeistungen
	Tagesplanung
End Enum
End Namespace
