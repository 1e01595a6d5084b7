' Assigns an explicit integer from 0 through 16 to each project status, so every name maps to a
' fixed number rather than depending on its position in the list.
#Region " Imports "


#End Region 'Imports


Namespace SuchMasken.Classes

    Public Enum EnumProjektStatus
        Kein = 0
        Erfassung = 1
        Akquise = 2
        ErfassungBeendet = 3
        Anfrage = 4
        Angebot = 5
        Auftragsbestätigung = 6
        Arbeitsvorbereitung = 7
        Arbeitsauftrag = 8
        Bearbeitung = 9
        Lieferschein = 10
        Aufmaß = 11
        Teilrechnung = 12
        ArbeitenAbgeschlossen = 13
        Schlußrechnung = 14
        Gutschrift = 15
        Absage = 16
    End Enum

End Namespace
