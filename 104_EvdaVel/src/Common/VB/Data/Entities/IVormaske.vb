' Describes one record's fields as properties, covering addresses, dates, amounts, numbering and
' free text, with no behavior of its own. Every date is a nullable Date?, so an unset date is
' Nothing rather than the default Date value. Four members are read-only, so callers can only read
' what the implementing class supplies or derives. Amounts such as Endwert, MWSt and Volumen are
' Double, so they can hold fractions.
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Entities
Public Interface IVormaske

    Property AbnahmeAm As Date?
    ''' <summary>
    ''' Read-only here; the enum's zero value is Manuell.
    ''' </summary>
    ReadOnly Property Adressgruppe As EnumAdressgruppe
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
    Property Endwert As Double
    Property Fahrtpauschale As Boolean
    Property GutschriftNr As String
    Property HAnrede As String
    Property HFax As String
    Property HName1 As String
    ''' <summary>
    ''' Read-only combined name; it cannot be assigned through this interface.
    ''' </summary>
    ReadOnly Property HName1VornameVorNachname As String
    Property HName2 As String
    Property HName3 As String
    Property HName4 As String
    Property HNr As String
    Property HOrt As String
    Property HPLZ As String
    Property HStraße As String
    ''' <summary>
    ''' Read-only flag supplied by the implementation, not set by callers.
    ''' </summary>
    ReadOnly Property IstReparatur As Boolean
    Property IstSynchronisiert As Boolean
    ''' <summary>
    ''' Read-only; only the implementing class provides the number.
    ''' </summary>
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
    Property ZBedFrist As Integer
    ''' <summary>
    ''' Unlike ZBedFrist and ZBedSkontoZeit, which are Integer, ZBedSkonto is Double and can hold
    ''' fractions.
    ''' </summary>
    Property ZBedSkonto As Double
    Property ZBedSkontoZeit As Integer
    Property ZBedText As String
    Property Zeit As String
    Property Zuschlagsfrist As Date?

End Interface
End Namespace
