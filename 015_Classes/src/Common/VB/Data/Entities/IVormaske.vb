' Defines a property-only contract with no behavior of its own for a project header record: dates,
' address and contact text, billing terms, numbering settings and flags. Implementing classes own
' storage and any derived values, and callers see only these members, so adding a member here
' forces every implementer to add it as well.
Namespace Common.VB.Data.Entities
    ''' <summary>
    ''' Project header data as read by Classes.Data.GetProjektByNr. Adressgruppe,
    ''' HName1VornameVorNachname, IstReparatur and KundenNr are read-only; everything else can be
    ''' set.
    ''' </summary>
    Public Interface IVormaske
        ''' <summary>
        ''' Every Date? member can be Nothing. Check HasValue before reading Value, or an
        ''' InvalidOperationException is thrown.
        ''' </summary>
        Property AbnahmeAm As Date?
        ReadOnly Property Adressgruppe As EnumAdressgruppe
        ''' <summary>
        ''' The interface makes no promise that String members are non-Nothing, so callers should
        ''' handle Nothing as well as empty text.
        ''' </summary>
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
        ''' Endwert, MWSt, Volumen and ZBedSkonto are Double, so arithmetic on them can pick up
        ''' binary rounding; compare with a tolerance rather than with =.
        ''' </summary>
        Property Endwert As Double
        Property Fahrtpauschale As Boolean
        Property GutschriftNr As String
        Property HAnrede As String
        Property HFax As String
        Property HName1 As String
        ''' <summary>
        ''' Read-only, so it can't be assigned through the interface; the implementing class must
        ''' produce the value itself.
        ''' </summary>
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
        ''' <summary>
        ''' RecordNr and Rundung are plain Integer, so unlike the Date? members they can't be
        ''' Nothing.
        ''' </summary>
        Property RecordNr As Integer
        Property Rundung As Integer
        Property Sachbearbeiter As String
        Property Status As String
        ''' <summary>
        ''' getPrjInfoProjekt appends this to the project number in the dialog header.
        ''' </summary>
        Property Suchbegriff As String
        Property Synchronisierung As Boolean
        Property Technischer_Leiter As String
        Property TitelErhöhen As String
        Property TitelStart As String
        Property Volumen As Double
        Property Werbezeilen1 As Boolean
        Property Werbezeilen2 As Boolean
        ''' <summary>
        ''' Typed Integer, unlike the Boolean flags around it, so it can hold more than two states.
        ''' </summary>
        Property Wetterabhängig As Integer
        Property Wiedervorlage As Date?
        Property ZBedFrist As Integer
        Property ZBedSkonto As Double
        ''' <summary>
        ''' ZBedFrist and ZBedSkontoZeit are Integer while ZBedSkonto is Double, so only the skonto
        ''' value can be fractional.
        ''' </summary>
        Property ZBedSkontoZeit As Integer
        Property ZBedText As String
        Property Zeit As String
        Property Zuschlagsfrist As Date?
    End Interface
End Namespace
