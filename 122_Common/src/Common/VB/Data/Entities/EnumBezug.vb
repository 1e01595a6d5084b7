' Reference kinds numbered implicitly 0 to 4 in declaration order.
Namespace Common.VB.Data.Entities

    Public Enum EnumBezug
        Projekt
        Reparatur
        Artikel
        Leistung
        Firma
    End Enum

End Namespace
