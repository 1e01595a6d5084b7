' Area kinds numbered implicitly from 0, so member order fixes the values.
Namespace Common.VB.Data.Entities

    Public Enum EnumBereich
        Projekt
        ProjektPositionen
        Reparatur
        ArtikelLeistungen
        Tagesplanung
    End Enum

End Namespace
