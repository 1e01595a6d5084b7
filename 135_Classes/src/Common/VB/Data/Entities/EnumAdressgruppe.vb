' Groups addresses; Manuell is 0 and each later member counts up by one, so Kunde is 1 and
' Sonstige 5.
Namespace Common.VB.Data.Entities

    Public Enum EnumAdressgruppe
        Manuell = 0
        Kunde
        Lieferant
        Architekt
        Interessent
        Sonstige
    End Enum

End Namespace
