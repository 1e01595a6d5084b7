' Names the categories of exchanged data and gives each one a fixed Integer code as its value. The
' members are listed out of numeric order.
Namespace Classes
    Public Enum EnumDATEVDatenkategorie
        Buchungsstapel = 21
        WiederkehrendeBuchungen = 65
        Buchungstextkonstanten = 67
        Sachkontenbeschriftung = 20
        KontoNotizen = 47
        DebitorenKreditoren = 16
        Textschluessel = 44
        Zahlungsbedingungen = 46
        DiverseAdressen = 48
        BuchungssaetzeAnlagenbuchfuehrung = 63
        FilialenAnlagenbuchfuehrung = 62
    End Enum


End Namespace
