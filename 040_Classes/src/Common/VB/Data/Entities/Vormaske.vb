' Holds the enums for reference, area, address group and position type, and the IVormaske property
' contract. The first three enums use implicit values that count up from 0 in declaration order.
' EnumPosArt stores the character code of a letter, so a one-letter code maps straight to a
' member. IVormaske groups address, date, invoice, payment-term and numbering data, and most dates
' are nullable.
Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' Values are implicit: Projekt = 0 through Firma = 4, so inserting or reordering members
    ''' renumbers every later one.
    ''' </summary>
    Public Enum EnumBezug
        Projekt
        Reparatur
        Artikel
        Leistung
        Firma
    End Enum

    ''' <summary>
    ''' Implicit values run 0 to 4, and Projekt = 0 is the default.
    ''' </summary>
    Public Enum EnumBereich
        Projekt
        ProjektPositionen
        Reparatur
        ArtikelLeistungen
        Tagesplanung
    End Enum

    ''' <summary>
    ''' Manuell = 0 is the default group; Sonstige ends the list at 5.
    ''' </summary>
    Public Enum EnumAdressgruppe
        Manuell
        Kunde
        Lieferant
        Architekt
        Interessent
        Sonstige
    End Enum

    ''' <summary>
    ''' Each member except POSITION_LEER equals the character code of its letter. For example,
    ''' POSITION_ARTIKEL = Asc("A") = 65 and POSITION_ZUSCHLAG = Asc("Z") = 90, so Chr(value) gives
    ''' the letter back. Each letter may appear only once, or two members would share a value.
    ''' </summary>
    Public Enum EnumPosArt
        ''' <summary>
        ''' Zero is the default of an unset EnumPosArt, so an unassigned position reads as empty.
        ''' </summary>
        POSITION_LEER = 0                       'Standard, Leerposition
        POSITION_ARTIKEL = Asc("A"c)            'Artikel
        POSITION_BAUSTEIN = Asc("B"c)           'Baustein (Alle Pos bis zur Summe)
        POSITION_DATUM = Asc("D"c)              'Datumsposition
        POSITION_GEWERK = Asc("G"c)             'Gewerkposition (zB Elektroarbeiten Sanitär etc, keine Hauptpo)
        POSITION_HAUPTPOSITION = Asc("H"c)      'Kopfposition
        POSITION_INFO = Asc("I"c)               'Informationsposition
        POSITION_KURZTEXT = Asc("K"c)           'Kurztext
        POSITION_LEISTUNG = Asc("L"c)           'Dient der Ziffer/Nummer und der Standardposition
        POSITION_MANUELL = Asc("M"c)            'Eine manuelle Position
        POSITION_NACHTRAG = Asc("N"c)           'Nachtragsposition
        ''' <summary>
        ''' Its value is 79 ("O"). "L" already belongs to POSITION_LEISTUNG, and reusing a letter
        ''' would give both members the same value.
        ''' </summary>
        POSITION_LOS = Asc("O"c)
        POSITION_PLATZ = Asc("P"c)              'Platzhalter
        POSITION_SUMME = Asc("S"c)              'Platzhalter für die Schlußsumme Netto
        POSITION_TITEL = Asc("T"c)              'Titelposition
        POSITION_UMBRUCH = Asc("U"c)            'Seitenumbruch
        POSITION_ZUSCHLAG = Asc("Z"c)           'Platzhalter, Zuschlagstext
    End Enum

    ''' <summary>
    ''' Read-only members (Adressgruppe, HName1VornameVorNachname, IstReparatur, KundenNr) can only
    ''' be supplied by the implementation, not set by callers. Date? members can be Nothing when no
    ''' date is present.
    ''' </summary>
    Public Interface IVormaske
        Property AbnahmeAm As Date?
        ReadOnly Property Adressgruppe() As EnumAdressgruppe
        Property AngebotAdresse As String
        Property Angebotsabgabe As Date?
        Property ArbAufDruckDatum As Date?
        Property Auftragseingang As Date?
        Property AusführungGeplantBis As Date?
        Property AusführungGeplantVon As Date?
        Property AusführungIstBis As Date?
        Property AusführungIstVon As Date?
        Property AuszuführendeArbeiten As String
        Property AutoNr As Boolean
        Property BAdresse As String
        Property BAdresseOhneTel As String
        Property BDatum As Date?
        Property Bemerkung As String
        Property Bestellzeichen As String
        Property Bezeichnung As String
        Property BName As String
        Property BNr As String
        Property BTelefon As String
        Property EDatum As Date?
        Property EName As String
        ''' <summary>
        ''' Endwert, MWSt and Volumen are Double, so sums in them can pick up binary rounding;
        ''' Rundung is a separate Integer setting.
        ''' </summary>
        Property Endwert As Double
        Property Fahrtpauschale As Boolean
        Property GutschriftNr As String
        Property HAnrede As String
        Property HFax As String
        Property HName1 As String
        ReadOnly Property HName1VornameVorNachname As String
        Property HName2 As String
        Property HName3 As String
        Property HName4 As String
        Property HNr As String
        Property HOrt As String
        Property HPLZ As String
        Property HStraße As String
        ReadOnly Property IstReparatur As Boolean
        Property IstSynchronisiert As Boolean
        ReadOnly Property KundenNr As String
        Property LBed As String
        Property LetztenPreisVerwenden As Boolean
        Property Material As String
        Property MWSt As Double
        Property PosErhöhen As String
        Property PosStart As String
        Property PrjRepNr As String
        Property Projektart As String
        Property RechnungsAdresse As String
        Property RechnungsDatum As Date?
        Property RechnungsNr As String
        Property RecordNr As Integer
        Property Rundung As Integer
        Property Sachbearbeiter As String
        Property Status As String
        Property Suchbegriff As String
        Property Synchronisierung As Boolean
        Property Technischer_Leiter As String
        Property TitelErhöhen As String
        Property TitelStart As String
        Property Volumen As Double
        Property Werbezeilen1 As Boolean
        Property Werbezeilen2 As Boolean
        Property Wetterabhängig As Integer
        Property Wiedervorlage As Date?
        ''' <summary>
        ''' ZBedFrist and ZBedSkontoZeit are Integers, and ZBedSkonto is a Double that belongs with
        ''' them in the payment terms.
        ''' </summary>
        Property ZBedFrist As Integer
        Property ZBedSkonto As Double
        Property ZBedSkontoZeit As Integer
        Property ZBedText As String
        Property Zeit As String
        Property Zuschlagsfrist As Date?
    End Interface
End Namespace
