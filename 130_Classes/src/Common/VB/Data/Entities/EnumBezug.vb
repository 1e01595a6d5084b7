' Lists five kinds of referenced record, numbered implicitly from 0 to 4.
Namespace Common.VB.Data.Entities
Public Enum EnumBezug
    Projekt
    Reparatur
    Artikel
    Leistung
    Firma
End Enum
End Namespace
