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
    ' The same kinds under the names that Erinnerung reads.
    Zuschlagsfrist = Zuschlag
    Abgabedatum = Abgabe
    WinArchivWiedervorlage = Archiv
    Wartungstermin = Wartung
End Enum
End Namespace
