' Lists five application areas, numbered implicitly from 0 to 4.
Namespace Common.VB.Data.Entities
Public Enum EnumBereich
    Projekt
    ProjektPositionen
    Reparatur
    ArtikelLeistungen
    Tagesplanung
End Enum
End Namespace
