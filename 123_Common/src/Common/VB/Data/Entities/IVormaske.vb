' Declares the property contract for project form records without any logic, so every getter and
' setter behaviour, defaulting and check comes from the implementing class. Callers read and write
' text, flag, number and optional date values through it, and the read-only members can be changed
' only inside the implementing type.
Namespace Common.VB.Data.Entities
''' <summary>
''' Contract for the project form data. Adressgruppe, HName1VornameVorNachname, IstReparatur and
''' KundenNr are read-only here, so implementations provide them and callers cannot set them through
''' this interface.
''' </summary>
Public Interface IVormaske
	''' <summary>
	''' Date members are Nullable(Of Date), so Nothing means no date is entered; check HasValue
	''' before reading Value.
	''' </summary>
	Property AbnahmeAm As Nullable(Of Date)
	ReadOnly Property Adressgruppe As EnumAdressgruppe
	Property AngebotAdresse As String
	Property Angebotsabgabe As Nullable(Of Date)
	Property ArbAufDruckDatum As Nullable(Of Date)
	Property Auftragseingang As Nullable(Of Date)
	Property AusführungGeplantBis As Nullable(Of Date)
	Property AusführungGeplantVon As Nullable(Of Date)
	Property AusführungIstBis As Nullable(Of Date)
	Property AusführungIstVon As Nullable(Of Date)
	Property AuszuführendeArbeiten As String
	''' <summary>
	''' Boolean and Integer members are not nullable, unlike the date members, so False or 0 cannot
	''' show that nothing was entered.
	''' </summary>
	Property AutoNr As Boolean
	Property BAdresse As String
	Property BAdresseOhneTel As String
	Property BDatum As Nullable(Of Date)
	Property Bemerkung As String
	Property Bestellzeichen As String
	Property Bezeichnung As String
	Property BName As String
	Property BNr As String
	Property BTelefon As String
	Property EDatum As Nullable(Of Date)
	Property EName As String
	''' <summary>
	''' Endwert, MWSt, Volumen and ZBedSkonto are Double, which is binary floating point, so a
	''' fraction such as 0.1 is stored only approximately and exact equality checks on sums can
	''' fail.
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
	Property HTelefon1 As String
	ReadOnly Property IstReparatur As Boolean
	Property IstSynchronisiert As Boolean
	ReadOnly Property KundenNr As String
	Property LBed As String
	Property LetztenPreisVerwenden As Boolean
	Property LieferDatum As Nullable(Of Date)
	Property Lieferung As String
	Property Material As String
	Property MWSt As Double
	Property PosErhöhen As String
	Property PosStart As String
	Property PrjRepNr As String
	Property Projektart As String
	Property RechnungsAdresse As String
	Property RechnungsDatum As Nullable(Of Date)
	Property RechnungsNr As String
	''' <summary>
	''' Integer is 32-bit in Visual Basic, so RecordNr ranges from -2,147,483,648 to 2,147,483,647
	''' and arithmetic past either end raises an overflow exception.
	''' </summary>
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
	Property Wiedervorlage As Nullable(Of Date)
	''' <summary>
	''' ZBedSkonto is a Double while ZBedFrist and ZBedSkontoZeit are Integer, so only ZBedSkonto
	''' can hold a fractional part such as 2.5.
	''' </summary>
	Property ZBedFrist As Integer
	Property ZBedSkonto As Double
	Property ZBedSkontoZeit As Integer
	Property ZBedText As String
	Property Zeit As String
	Property Zuschlagsfrist As Nullable(Of Date)

End Interface
End Namespace
