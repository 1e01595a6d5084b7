' Lists DATEV data categories with explicitly assigned numbers, so converting a member to Integer
' yields its number, e.g. Buchungsstapel gives 21.
Namespace Classes
''' <summary>
''' Mögliche Enum-Werte von Datev-Datenkategorien
''' </summary>
Public Enum EnumDATEVDatenkategorie
    Buchungsstapel = 21
    WiederkehrendeBuchungen = 65
    Buchungstextkonstanten = 67
    ''' <summary>
    ''' Declaration order does not follow the numbers, so sorting members by value changes their
    ''' order.
    ''' </summary>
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
