' Defines fixed integer codes zero through five for the address groups listed below.
Namespace SuchMasken.Classes

    Public Enum EnumAdressgruppe
        Manuell = 0
        Kunde = 1
        Lieferant = 2
        Architekt = 3
        Interessent = 4
        Sonstige = 5
    End Enum

End Namespace
