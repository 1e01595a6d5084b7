Namespace Common.VB.Data.Entities
''' <summary>
''' Keine is 0, so an unset reminder type reads as none.
''' </summary>
Public Enum EnumErinnerungsart
    Keine
    Wiedervorlage
    Zuschlag
    Abgabe
    Auftragsbeginn
    Auftragsende
    Archiv
    Wartung
End Enum
End Namespace
