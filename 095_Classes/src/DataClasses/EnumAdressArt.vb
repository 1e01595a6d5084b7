' Lists address kinds, numbered implicitly from 0 (Manuell) to 5 (Sonstige).
Namespace DataClasses

    Public Enum EnumAdressArt
        Manuell
        Kunde
        Interessent
        Lieferant
        Architekt
        Sonstige
    End Enum

End Namespace
