' Declares integer enums for address groups, areas, references and position kinds, all with
' explicit values. Because the numbers are fixed, they can be stored and compared as plain
' integers.
Namespace Common.VB.Data.Entities

    ''' <summary>
    ''' Unbekannt shares the value 0 with Manuell, so a stored 0 reads back as either name, and
    ''' converting 0 to text may give either of them.
    ''' </summary>
    Public Enum EnumAdressgruppe As Integer
        Manuell = 0
        Kunde = 1
        Lieferant = 2
        Architekt = 3
        Interessent = 4
        Sonstige = 5
        ' a manual address: no master data of a group (WinReport's PDF forms skip it)
        Unbekannt = Manuell
    End Enum

    Public Enum EnumBereich As Integer
        Projekt = 0
        ProjektPositionen = 1
        Reparatur = 2
        ArtikelLeistungen = 3
        Tagesplanung = 4
    End Enum

    Public Enum EnumBezug As Integer
        Projekt = 0
        Reparatur = 1
        Artikel = 2
        Leistung = 3
    End Enum

    ''' <summary>
    ''' The values have gaps between them, so check an integer with Enum.IsDefined rather than a
    ''' range test before casting it to this enum.
    ''' </summary>
    Public Enum EnumPosArt As Integer
        POSITION_LEER = 0
        POSITION_ARTIKEL = 65
        POSITION_BAUSTEIN = 66
        POSITION_DATUM = 68
        POSITION_GEWERK = 71
        POSITION_HAUPTPOSITION = 72
        POSITION_INFO = 73
        POSITION_KURZTEXT = 75
        POSITION_LEISTUNG = 76
        POSITION_MANUELL = 77
        POSITION_NACHTRAG = 78
        POSITION_LOS = 79
        POSITION_PLATZ = 80
        POSITION_SUMME = 83
        POSITION_TITEL = 84
        POSITION_UMBRUCH = 85
        POSITION_ZUSCHLAG = 90
    End Enum

End Namespace
