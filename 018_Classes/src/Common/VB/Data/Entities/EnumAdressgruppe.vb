' Address groups with fixed Integer values from 0 (Manuell) to 5 (Sonstige).
Namespace Common.VB.Data.Entities
    Public Enum EnumAdressgruppe
        Manuell = 0
        Kunde = 1
        Lieferant = 2
        Architekt = 3
        Interessent = 4
        Sonstige = 5
    End Enum
End Namespace
