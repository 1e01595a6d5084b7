-- Per-company database "Velvelor<FirmenNr:000>", e.g. Velvelor001 (DataAccess: tables "<DBName>_<Table>").
-- One CREATE TABLE per table; parts append their tables here.

CREATE TABLE Projek_Nachtrag (
    PrjNr nvarchar(20) NULL,
    NachtragNr int NULL
);

CREATE TABLE Projek_Druckparameter2 (
    PrjNr nvarchar(20) NULL,
    VariantenNr int NULL
);

CREATE TABLE Projek_Aufgaben (
    PrjNr nvarchar(20) NULL,
    -- 085 (project search: the project's notes)
    [Notizen] nvarchar(max) NULL
);

CREATE TABLE PLeist_Materialauflistung (
    RecordNr int NULL,
    LeistNr nvarchar(20) NULL,
    PosNr int NULL,
    ArtikelNr nvarchar(30) NULL,
    Bezeichnung nvarchar(255) NULL,
    Menge float NULL,
    Rabatt float NULL,
    NettoEK float NULL,
    Preis float NULL,
    Lohnminuten float NULL,
    Einheit nvarchar(10) NULL,
    GeändertWann datetime NULL,
    KiloPreis float NULL,
    Verschnitt float NULL,
    GewichtProEinheit float NULL,
    Hilfsmittel bit NULL,
    MitZuschnitt bit NULL,
    BezugsKosten float NULL,
    Preiseinheit int NULL,
    LieferantenNr nvarchar(20) NULL,
    Verschnittbezeichnung nvarchar(50) NULL,
    VerschnittAufMenge bit NULL,
    Variante int NULL
);

CREATE INDEX RecordNr ON PLeist_Materialauflistung (RecordNr);

CREATE TABLE SArtik_Stammdaten (
    ArtikelNr nvarchar(30) NOT NULL PRIMARY KEY,
    AngelegtWer nvarchar(50) NULL,
    -- 009 (DATANORM import: ArtikelStammdatenRepository)
    [Kurztext] nvarchar(80) NULL,
    [Warengruppe] nvarchar(10) NULL,
    [AngelegtWann] datetime NULL,
    [GeändertWann] datetime NULL,
    [GeändertWer] nvarchar(50) NULL,
    [BewegungWann] datetime NULL,
    [Rabatt] float NULL,
    [NettoEK] float NULL,
    [Mengeneinheit] nvarchar(10) NULL,
    [Preiseinheit] int NULL,
    [Rabattgruppe] nvarchar(5) NULL,
    [MatchCode] nvarchar(15) NULL,
    [Alternativ-Artikelnummer] nvarchar(15) NULL,
    [Katalogseite] nvarchar(8) NULL,
    [Kupfer-Gewichtsmerker] tinyint NULL,
    [Kupfer-Kennzahl] int NULL,
    [Kupfer-Gewicht] float NULL,
    [EAN-Nummer] nvarchar(3) NULL,
    [Anbindungsnummer] nvarchar(12) NULL,
    [W-Gruppe] nvarchar(20) NULL,
    [Kostenart] tinyint NULL,
    [Verpackungsmenge] int NULL,
    [Erstellerkürzel] nvarchar(4) NULL,
    [Reverenznummer] nvarchar(17) NULL,
    [Langtext] nvarchar(max) NULL,
    [Dimensionstext] nvarchar(max) NULL,
    [Notizen] nvarchar(max) NULL,
    [Streckenpreis] float NULL,
    [Lagerpreis] float NULL,
    [Rechnungstext] nvarchar(max) NULL,
    [Qualitätstext] nvarchar(max) NULL,
    [Umsatz] float NULL,
    [UmsatzVorjahr] float NULL,
    [Erlöskonto] nvarchar(50) NULL,
    [Materialgruppe] int NULL,
    [Festpreis] float NULL,
    [Inventurkennzeichen] bit NULL,
    [Lieferkennzeichen] nvarchar(1) NULL,
    [Lohngruppe] int NULL,
    [Lohnminuten] float NULL,
    [LVNr] nvarchar(3) NULL,
    [MWSt] nvarchar(1) NULL,
    [Provision] nvarchar(1) NULL,
    [Verwaltung] nvarchar(1) NULL,
    [Materialauflistung] nvarchar(1) NULL,
    [ListenPreis] nvarchar(1) NULL,
    [ZuAbKalkulation] nvarchar(1) NULL,
    [Inventurmenge] float NULL,
    [WDMKennzeichen] bit NULL,
    [BezugsKosten] float NULL,
    [KiloPreis] float NULL,
    [Verschnitt] float NULL,
    [GewichtProEinheit] float NULL,
    [Hilfsmittel] float NULL,
    [MitZuschnitt] bit NULL,
    [VerschnittBezeichnung] nvarchar(20) NULL,
    [RecordNr] int NULL,
    [KartonsProPalette] int NULL,
    [ArtikelProKarton] int NULL,
    [EANNummer] nvarchar(20) NULL,
    [PreiseinheitAlt] int NULL,
    [empfVK] float NULL,
    [RabattNichtPflegen] bit NULL,
    [DatanormSatzArt] nvarchar(1) NULL
);

CREATE TABLE SArtik_Lieferantendaten (
    ArtikelNr nvarchar(30) NOT NULL,
    -- 009 (DATANORM import: ArtikelLieferantendatenRepository, DatanormDbWriter.UpdateLieferantendaten)
    [Zeile] int NULL,
    [LieferantenNr] nvarchar(20) NULL,
    [LieferantName] nvarchar(50) NULL,
    [BestellNr] nvarchar(30) NULL,
    [Rabattgruppe] nvarchar(5) NULL,
    [Rabatt] float NULL,
    [NettoEK] float NULL,
    [Änderung] datetime NULL,
    [Bemerkung] nvarchar(max) NULL,
    [StandardLieferant] bit NULL
);

CREATE TABLE SLeist_Stammdaten (
    LeistNr nvarchar(20) NOT NULL PRIMARY KEY,
    AngelegtWer nvarchar(50) NULL,
    -- 045 MeldaRo LeistungRepository (the columns 066 reads)
    RecordNr int NULL,
    Kurztext nvarchar(255) NULL,
    Langtext nvarchar(max) NULL,
    Warengruppe nvarchar(50) NULL,
    Mengeneinheit nvarchar(50) NULL,
    Festpreis float NULL,
    MatKosten float NULL,
    Materialgruppe int NULL,
    Lohnminuten float NULL,
    Lohngruppe int NULL,
    Fremdkosten float NULL,
    Fremdgruppe int NULL
);

-- 045 MeldaRo: calculation groups that LeistungRepository hangs on each service (Lohn-, Mat-, FremdKalkRepository)
CREATE TABLE Firmen_LohnKalk (
    Nummer int NULL,
    Bezeichnung nvarchar(50) NULL,
    BezLohn float NULL,
    Gemeinkosten float NULL,
    FixeLGK float NULL,
    Gewinn float NULL,
    VerLohn float NULL,
    DefaultLohngruppe bit NULL,
    AuslTag float NULL
);

CREATE TABLE Firmen_MatKalk (
    Nummer int NULL,
    Bezeichnung nvarchar(50) NULL,
    Gemeinkosten float NULL,
    Gewinn float NULL,
    DefaultMatgruppe bit NULL
);

CREATE TABLE Firmen_FremdKalk (
    Nummer int NULL,
    Bezeichnung nvarchar(50) NULL,
    Gemeinkosten float NULL,
    Gewinn float NULL,
    DefaultFremdgruppe bit NULL
);

-- 045 MeldaRo: commodity groups (WLGruppeRepository; 066 starts on the root group "")
CREATE TABLE Waren_WLGruppe (
    Zaehler int NULL,
    Gruppe nvarchar(30) NULL,
    Bezeichnung nvarchar(255) NULL,
    Hauptgruppe nvarchar(30) NULL,
    LieferantNr nvarchar(50) NULL,
    Untergruppen bit NULL,
    Bild nvarchar(255) NULL
);

-- 045 MeldaRo: pictures of a service (LeistungBildRepository)
CREATE TABLE SLeist_Bilder2 (
    RecordNr int NULL,
    LeistNr nvarchar(20) NULL,
    BildPfad nvarchar(255) NULL,
    Notizen nvarchar(max) NULL
);

-- 045 MeldaRo: the user's order of services (LeistungReihenfolgeRepository)
CREATE TABLE SLeist_Reihenfolge (
    RecordNr int NULL,
    LeistNr nvarchar(20) NULL,
    BenutzerNr int NULL,
    ReihenfolgeNr int NULL
);

CREATE TABLE SLeist_Materialauflistung (
    LeistNr nvarchar(20) NOT NULL
);

-- 022 (Lohnarten) and 061 (per-company settings tables <X…>_Einstellungen)

CREATE TABLE Nachka_Lohnarten (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Nummer] nvarchar(4) NULL,
    [Bezeichnung] nvarchar(40) NULL,
    [Faktor] float NULL,
    [Festbetrag] float NULL,
    [ExportLohn] bit NULL,
    [StundenNichtRechnen] bit NULL,
    [LohnartTyp] int NULL,
    [Reihenfolge] int NULL,
    [IsDefault] bit NULL,
    [BRZSymbol] nvarchar(3) NULL,
    [BRZLohnart] nvarchar(3) NULL,
    [BRZSymbolBezahlt] bit NULL,
    [BRZSymbolMitStunden] bit NULL,
    [BeschreibungZeitApp] nvarchar(40) NULL,
    [DatevAusfallschluessel] nvarchar(10) NULL,
    [DatevLohnart] nvarchar(4) NULL
);

CREATE TABLE XPAS_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XARCHIV_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XPLANER_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XBZP_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XVELVELOR_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XTELEFONIEPLUS_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XOP_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XWINARCHIVDMS_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XAPM_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

-- Project positions (Common.VB.Data.Repositories.ProjektPositionRepository: DBName "Projek", table "Position2").
CREATE TABLE Projek_Position2 (
    [Arbeitsminuten] float NULL,
    [BereichBis] int NULL,
    [BereichVon] int NULL,
    [Bezeichnung] nvarchar(255) NULL,
    [BildDruck] bit NULL,
    [BildPfad] nvarchar(255) NULL,
    [BildPfadAufmaßBer] nvarchar(255) NULL,
    [EHPreis] float NULL,
    [Festpreis] float NULL,
    [FremdKosten] float NULL,
    [FremdGemeinkostenSatz] float NULL,
    [FremdGewinnSatz] float NULL,
    [Fremdgruppe] int NULL,
    [GewinnVerrechnungstyp] int NULL,
    [HauptpositionsArt] int NULL,
    [Herkunft] int NULL,
    [IstMenge] float NULL,
    [IstMengenText] nvarchar(255) NULL,
    [LfdNr] int NULL,
    [LohnBezahlt] float NULL,
    [LohnGemeinkostenSatz] float NULL,
    [LohnGewinnSatz] float NULL,
    [Lohngruppe] int NULL,
    [Lohnminuten] float NULL,
    [LohnminutenFertigung] float NULL,
    [Lohnwert] float NULL,
    [MaterialGemeinkostenSatz] float NULL,
    [MaterialGewinnSatz] float NULL,
    [Materialgruppe] int NULL,
    [MaterialKosten] float NULL,
    [Materialwert] float NULL,
    [Mengeneinheit] nvarchar(255) NULL,
    [Nachtragstyp] int NULL,
    [Nr] nvarchar(255) NULL,
    [NrStamm] nvarchar(255) NULL,
    [PosArt] nvarchar(255) NULL,
    [PosNr] nvarchar(255) NULL,
    [PrjNr] nvarchar(255) NULL,
    [Projspez] int NULL,
    [Rabatt] float NULL,
    [RecordNr] int NULL,
    [Schluessel] nvarchar(255) NULL,
    [SollMenge] float NULL,
    [Text] nvarchar(max) NULL,
    [UnterArt] int NULL,
    [ZuAbschlagArt] nvarchar(255) NULL,
    [ZuAbschlagAufWas] nvarchar(255) NULL,
    [ZuAbschlagBetrag] float NULL,
    [ZuAbschlagFestpreis] bit NULL,
    [ZuAbschlagFestpreisSatz] float NULL,
    [ZuAbschlagFremdSatz] float NULL,
    [ZuAbschlagLohnSatz] float NULL,
    [ZuAbschlagMaterialSatz] float NULL,
    [ZuAbschlagProzBetr] bit NULL,
    [ZuAbschlagBerücksichtigen] bit NULL,
    [SchaetzArbZeitMann] float NULL,
    [SchaetzArbZeitTage] float NULL,
    [SchaetzArbZeitStunden] float NULL,
    [Intervall] int NULL,
    [LieferantenNr] nvarchar(255) NULL,
    [VerschnittBezeichnung] nvarchar(255) NULL,
    [VerschnittAufMenge] bit NULL,
    [Collapse] bit NULL,
    [Preiseinheit] int NULL,
    [Variante] int NULL,
    [NettoMenge] float NULL,
    [Reserve] float NULL,
    [SubunternehmerNr] nvarchar(255) NULL,
    [Bauphase] int NULL,
    [BauphaseBez] nvarchar(255) NULL,
    [NrStammLeist] nvarchar(255) NULL,
    [Fertigstellungsgrad] float NULL,
    [Rapport] bit NULL,
    [DatumVon] datetime NULL,
    [DatumBis] datetime NULL,
    [Bemerkung] nvarchar(max) NULL,
    [BearbeitetAm] datetime NULL,
    [ErstelltAm] datetime NULL,
    [BearbeitetVon] nvarchar(255) NULL,
    [ErstelltVon] nvarchar(255) NULL
);

-- 064 (DMS API callbacks: address and search term of an order); 135/018 (booking batch: project and repair data)

CREATE TABLE Projek_Vormaske (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PrjNr] nvarchar(20) NULL,
    [HNr] nvarchar(20) NULL,
    [PrjSuchbegriff] nvarchar(100) NULL,
    [PrjBezeichnung] nvarchar(255) NULL,
    [BNr] nvarchar(50) NULL,
    [Projektart] nvarchar(50) NULL,
    [Sachbearbeiter] nvarchar(50) NULL,
    [PrjEDatum] datetime NULL,
    [PrjEName] nvarchar(50) NULL,
    [PrjBDatum] datetime NULL,
    [PrjBName] nvarchar(50) NULL,
    [Status] nvarchar(20) NULL,
    [HAnrede] nvarchar(50) NULL,
    [HName1] nvarchar(100) NULL,
    [HName2] nvarchar(100) NULL,
    [HName3] nvarchar(100) NULL,
    [HName4] nvarchar(100) NULL,
    [HStraße] nvarchar(100) NULL,
    [HNKZ] nvarchar(10) NULL,
    [HPLZ] nvarchar(10) NULL,
    [HOrt] nvarchar(100) NULL,
    [HTelefon] nvarchar(50) NULL,
    [HTelefon2] nvarchar(50) NULL,
    [HFax] nvarchar(50) NULL,
    [HMobil] nvarchar(50) NULL,
    [BAdresse] nvarchar(255) NULL,
    [AngebotAdresse] nvarchar(20) NULL,
    [RechnungsAdresse] nvarchar(20) NULL,
    [ArchAdresse] nvarchar(20) NULL,
    [AufbestAdresse] nvarchar(20) NULL
);

CREATE TABLE Projek_Vormaske2 (
    [RecordNr2] int NULL,
    [PrjNr2] nvarchar(255) NULL,
    [Synchronisierung] bit NULL,
    [IstSynchronisiert] bit NULL,
    [HEMail] nvarchar(255) NULL,
    [HMobil2] nvarchar(255) NULL,
    [WartungPrjNr] nvarchar(255) NULL,
    [WartungsProjekt] bit NULL,
    [WartungsIntervall] int NULL,
    [WartungsErinnerungTageVor] int NULL,
    [WartungFolgeDatum] datetime NULL,
    [WartungAuftrNr] nvarchar(255) NULL,
    [ArbAufDruckDatum] datetime NULL,
    [VarPrjSpez] bit NULL
);

CREATE TABLE Repara_Vormaske (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [RepNr] nvarchar(20) NULL,
    [HNr] nvarchar(20) NULL,
    [RepSuchbegriff] nvarchar(100) NULL,
    [RepBezeichnung] nvarchar(255) NULL,
    [BNr] nvarchar(50) NULL,
    [Sachbearbeiter] nvarchar(50) NULL,
    [RepEDatum] datetime NULL,
    [RepEName] nvarchar(50) NULL,
    [RepBDatum] datetime NULL,
    [RepBName] nvarchar(50) NULL,
    [Status] nvarchar(20) NULL,
    [HAnrede] nvarchar(50) NULL,
    [HName1] nvarchar(100) NULL,
    [HName2] nvarchar(100) NULL,
    [HName3] nvarchar(100) NULL,
    [HName4] nvarchar(100) NULL,
    [HStraße] nvarchar(100) NULL,
    [HPLZ] nvarchar(10) NULL,
    [HOrt] nvarchar(100) NULL,
    [HTelefon] nvarchar(50) NULL,
    [HFax] nvarchar(50) NULL,
    [BAdresse] nvarchar(255) NULL,
    [Endwert] float NULL,
    [Bestellzeichen] nvarchar(255) NULL
);

-- 009 (DATANORM/DATPREIS import: long texts, supplier discount groups)

CREATE TABLE [SArtik_Einfügetexte] (
    [TextNr] nvarchar(13) NOT NULL PRIMARY KEY,
    [Text] nvarchar(max) NULL,
    [DatanormSatzArt] nvarchar(1) NULL,
    [ActionInDB] nvarchar(20) NULL
);

CREATE TABLE Firmen_Rabatt (
    [LieferantNr] nvarchar(7) NULL,
    [Nummer] int NULL,
    [Gruppe] nvarchar(15) NULL,
    [Bezeichnung] nvarchar(255) NULL,
    [Rabatt] float NULL
);

-- 043 (GoBD export: customers, suppliers, outgoing invoices and credit notes; tax groups: Firmen_MWSt)

-- the company's address (frmMain.Load: FirmenAdresseRepository)
CREATE TABLE Firmen_Adressen (
    [Anrede] nvarchar(100) NULL,
    [Name1] nvarchar(100) NULL,
    [Name2] nvarchar(100) NULL,
    [Name3] nvarchar(100) NULL,
    [Name4] nvarchar(100) NULL,
    [Straße] nvarchar(100) NULL,
    [PLZ] nvarchar(100) NULL,
    [Ort] nvarchar(100) NULL,
    [PPLZ] nvarchar(100) NULL,
    [Postfach] nvarchar(100) NULL,
    [Werbezeilen1] nvarchar(max) NULL,
    [Werbezeilen2] nvarchar(max) NULL,
    [Briefkopf] nvarchar(max) NULL,
    [Brieffuß] nvarchar(max) NULL,
    [BriefkopfFolgeseite] nvarchar(max) NULL,
    [BrieffußFolgeseite] nvarchar(max) NULL,
    [UStG13bText] nvarchar(max) NULL,
    [HinweisAufbewahrung] nvarchar(max) NULL,
    [NKZ] nvarchar(100) NULL,
    [BIC] nvarchar(100) NULL,
    [IBAN] nvarchar(100) NULL,
    [CreditorID] nvarchar(100) NULL,
    [BankName] nvarchar(100) NULL,
    [Bundesland] int NULL,
    [EMail] nvarchar(100) NULL
);

CREATE TABLE SKunde_Adressen (
    [KundenNr] nvarchar(20) NOT NULL PRIMARY KEY,
    [Name1] nvarchar(50) NULL,
    [Straße] nvarchar(50) NULL,
    [PLZ1] nvarchar(10) NULL,
    [Ort] nvarchar(50) NULL,
    [UStID] nvarchar(20) NULL,
    -- 114 (address synchronizer: customer addresses -> Outlook contacts)
    [RecordNr] int NULL,
    [AdressAnrede] nvarchar(25) NULL,
    [BriefAnsprech] nvarchar(50) NULL,
    [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL,
    [Name4] nvarchar(40) NULL,
    [Postfach] nvarchar(10) NULL,
    [NKZ] nvarchar(3) NULL,
    [PLZ2] nvarchar(5) NULL,
    [Telefon1] nvarchar(20) NULL,
    [Telefon2] nvarchar(20) NULL,
    [Telefax] nvarchar(20) NULL,
    [Branche] nvarchar(20) NULL,
    [Notizen] ntext NULL,
    [AnzahlBaustellen] int NULL,
    [AngelegtWann] nvarchar(10) NULL,
    [GeändertWann] nvarchar(10) NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [GeändertWer] nvarchar(50) NULL,
    [EigenKundenNr] nvarchar(10) NULL,
    [DatanormKZ] nvarchar(5) NULL,
    [eMail] nvarchar(100) NULL,
    [Homepage] nvarchar(100) NULL,
    [SAPKundenNr] nvarchar(15) NULL,
    [Stadtteil] nvarchar(40) NULL,
    [Mobil1] nvarchar(20) NULL,
    [Mobil2] nvarchar(20) NULL,
    [NotizenRTF] ntext NULL,
    [BildArchivDMSGUID] nvarchar(40) NULL,
    [LeitwegID] nvarchar(50) NULL
);

CREATE TABLE SLiefe_Adressen (
    [KundenNr] nvarchar(20) NOT NULL PRIMARY KEY,
    [Name1] nvarchar(50) NULL,
    [Straße] nvarchar(50) NULL,
    [PLZ1] nvarchar(10) NULL,
    [Ort] nvarchar(50) NULL,
    [UStID] nvarchar(20) NULL,
    -- 135/018 (DATEV/Pelsaria: suppliers as creditors, AdresseRepository)
    [RecordNr] int NULL,
    [AdressAnrede] nvarchar(25) NULL,
    [BriefAnsprech] nvarchar(50) NULL,
    [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL,
    [Name4] nvarchar(40) NULL,
    [Postfach] nvarchar(10) NULL,
    [NKZ] nvarchar(3) NULL,
    [PLZ2] nvarchar(5) NULL,
    [Telefon1] nvarchar(20) NULL,
    [Telefon2] nvarchar(20) NULL,
    [Telefax] nvarchar(20) NULL,
    [Branche] nvarchar(20) NULL,
    [Notizen] ntext NULL,
    [AnzahlBaustellen] int NULL,
    [AngelegtWann] datetime NULL,
    [GeändertWann] datetime NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [GeändertWer] nvarchar(50) NULL,
    [EigenKundenNr] nvarchar(10) NULL,
    [DatanormKZ] nvarchar(5) NULL,
    [eMail] nvarchar(100) NULL,
    [Homepage] nvarchar(100) NULL,
    [SAPKundenNr] nvarchar(15) NULL,
    [Stadtteil] nvarchar(40) NULL,
    [Mobil1] nvarchar(20) NULL,
    [Mobil2] nvarchar(20) NULL,
    -- 090 (ProfiBuchen: supplier found by the customer number the invoice names; the address shown)
    [EigenKundenNrNeu] nvarchar(20) NULL,
    [Strasse] nvarchar(50) NULL
);

CREATE TABLE Rechaus_Buchungen (
    [Transaktionsnummer] int NOT NULL PRIMARY KEY,
    [Belegart] nvarchar(20) NULL,
    [Belegnummer] nvarchar(20) NULL,
    [Buchungsdatum] datetime NULL,
    [Konto] nvarchar(20) NULL,
    [Betrag] float NULL,
    [Steuer] float NULL
);

-- 114 (address synchronizer: contact persons and employees -> Outlook contacts)

CREATE TABLE SKunde_Ansprechpartner (
    [RecordNr] int NOT NULL PRIMARY KEY,
    [KundenNr] nvarchar(7) NULL,
    [Name] nvarchar(50) NULL,
    [Anrede] nvarchar(4) NULL,
    [Titel] nvarchar(20) NULL,
    [Abteilung] nvarchar(20) NULL,
    [Telefon] nvarchar(20) NULL,
    [Autotelefon] nvarchar(20) NULL,
    [Telefax] nvarchar(20) NULL,
    [Erreichbar] nvarchar(50) NULL,
    [Notizen] ntext NULL,
    [eMail] nvarchar(100) NULL,
    [Geburtstag] datetime NULL,
    [SAPAnsprechNr] nvarchar(15) NULL,
    [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL,
    [Name4] nvarchar(40) NULL,
    [Straße] nvarchar(40) NULL,
    [PLZ] nvarchar(5) NULL,
    [Ort] nvarchar(40) NULL,
    [NKZ] nvarchar(3) NULL
);

CREATE TABLE SMitarb_Stammdaten (
    [RecordNr] int NOT NULL PRIMARY KEY,
    [Nummer] nvarchar(4) NULL,
    [Personalnummer] nvarchar(10) NULL,
    [Name1] nvarchar(40) NULL,
    [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL,
    [Name4] nvarchar(40) NULL,
    [AdressAnrede] nvarchar(25) NULL,
    [BriefAnsprech] nvarchar(50) NULL,
    [Strasse] nvarchar(40) NULL,
    [Postfach] nvarchar(10) NULL,
    [NKZ] nvarchar(3) NULL,
    [PLZ1] nvarchar(5) NULL,
    [Ort] nvarchar(40) NULL,
    [PLZ2] nvarchar(5) NULL,
    [Telefon1] nvarchar(20) NULL,
    [Telefon2] nvarchar(20) NULL,
    [Telefax] nvarchar(20) NULL,
    [NotizenAdresse] ntext NULL,
    [eMail1] nvarchar(100) NULL,
    [eMail2] nvarchar(100) NULL,
    [Mobil1] nvarchar(20) NULL,
    [Mobil2] nvarchar(20) NULL,
    [Geburtstag] datetime NULL,
    [DatumEintritt] datetime NULL,
    [DatumAustritt] datetime NULL,
    [Status] tinyint NULL,
    [ExportLohn] bit NULL,
    [CardID] nvarchar(12) NULL,
    [ScanndyID] nvarchar(4) NULL,
    [LeistNr] nvarchar(20) NULL,
    [TomTomID] nvarchar(4) NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [AngelegtWann] datetime NULL,
    [GeaendertWer] nvarchar(50) NULL,
    [GeaendertWann] datetime NULL,
    [Aktiv] bit NULL,
    [Fuehrerschein] nvarchar(100) NULL,
    [SteuerIdentNr] nvarchar(100) NULL,
    [BildPfad] nvarchar(255) NULL,
    [NotizenPerson] ntext NULL,
    [Kontonummer] nvarchar(15) NULL,
    [Bankleitzahl] nvarchar(15) NULL,
    [BankName] nvarchar(50) NULL,
    [IBAN] nvarchar(50) NULL,
    [BIC] nvarchar(50) NULL,
    [Steuerklasse] nvarchar(10) NULL,
    [Kirchensteuer] bit NULL,
    [AnzahlKinder] int NULL,
    [Familienstand] nvarchar(50) NULL,
    [BerufErlernt] nvarchar(100) NULL,
    [Geburtsort] nvarchar(100) NULL,
    [Krankenkasse] nvarchar(100) NULL,
    [UrlaubGesamt] float NULL,
    [UrlaubGenommen] float NULL,
    [UrlaubRestVorjahr] float NULL,
    [KrankTage] float NULL,
    [VWL] nvarchar(150) NULL,
    [Nationalitaet] nvarchar(50) NULL,
    [RentenVersNr] nvarchar(50) NULL,
    [ArbeitszeitWoche] float NULL,
    [BRZBetrieb] nvarchar(6) NULL,
    [AktivInZeitApp] bit NULL,
    [LohnartZeitAppAbweichend] nvarchar(4) NULL,
    [BildArchivDMSGUID] nvarchar(40) NULL
);

-- 126 (WinMail host: Outlook mail folders per computer user)

CREATE TABLE Archiv_MailOrdner (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [OrdnerName] nvarchar(255) NULL,
    [ComputerUser] nvarchar(255) NULL,
    [UeberwachungsOrdner] bit NULL,
    [AbgeschlosseneProjekteOrdner] bit NULL,
    [Anzeigen] bit NULL,
    [DefaultOrdner] bit NULL,
    [GeaendertWann] datetime NULL,
    [GeaendertWer] nvarchar(50) NULL
);

-- 135/018 (DATEV and Pelsaria interfaces: open items, bank accounts, tax rates, payment terms, FIBU data)

CREATE TABLE OP_BuchungenKunden (
    [BuchungsNr] int NOT NULL PRIMARY KEY,
    [ProjektNr] nvarchar(9) NULL,
    [KundenNr] nvarchar(7) NULL,
    [KundenName] nvarchar(50) NULL,
    [KundenStraße] nvarchar(50) NULL,
    [KundenNKZ] nvarchar(3) NULL,
    [KundenPLZ] nvarchar(5) NULL,
    [KundenOrt] nvarchar(50) NULL,
    [RechnungsNr] nvarchar(8) NULL,
    [Betrag] float NULL,
    [MWST] float NULL,
    [Datum] datetime NULL,
    [Fälligkeit] int NULL,
    [SkontoZeit] int NULL,
    [Skonto] float NULL,
    [Mahnstufe] int NULL,
    [Mahndatum] datetime NULL,
    [Buchungsart] nvarchar(50) NULL,
    [Bank] nvarchar(50) NULL,
    [BuchungsNrBezug] int NULL,
    [Ausbuchen] float NULL,
    [GrundAusgebucht] nvarchar(255) NULL,
    [RechnungsKZ] int NULL,
    [Paletten] bit NULL,
    [MandatID] nvarchar(35) NULL,
    [MandatDatum] datetime NULL,
    [SkontoBezugAuf] nvarchar(20) NULL,
    [ZBedDATEVNr] int NULL,
    [UStG13bHinweisGedruckt] bit NULL,
    [StatusExportRechnung] int NULL,
    [ForderungZweifelhaft] bit NULL,
    [Zahlbetrag] float NULL,
    [ArchivDMSGUID] nvarchar(40) NULL
);

CREATE TABLE OP_BuchungenLieferanten (
    [BuchungsNr] int NOT NULL PRIMARY KEY,
    [LieferantNr] nvarchar(7) NULL,
    [LieferantName] nvarchar(50) NULL,
    [LieferantStraße] nvarchar(50) NULL,
    [LieferantNKZ] nvarchar(3) NULL,
    [LieferantPLZ] nvarchar(5) NULL,
    [LieferantOrt] nvarchar(50) NULL,
    [RechnungsNr] nvarchar(50) NULL,
    [Betrag] float NULL,
    [MWST] float NULL,
    [Datum] datetime NULL,
    [Fälligkeit] int NULL,
    [SkontoZeit] int NULL,
    [Skonto] float NULL,
    [Buchungsart] nvarchar(50) NULL,
    [Bank] nvarchar(50) NULL,
    [BuchungsNrBezug] int NULL,
    [Datevkonto] int NULL,
    [ProjektNr] nvarchar(8) NULL,
    [Bemerkung] nvarchar(80) NULL,
    [ZahlungsArt] nvarchar(80) NULL,
    [DatevSkontoKonto] int NULL,
    [MandatID] nvarchar(35) NULL,
    [MandatDatum] datetime NULL,
    [Datevkonto2] nvarchar(10) NULL,
    [DatevSkontoKonto2] nvarchar(10) NULL,
    [Dokument] nvarchar(255) NULL,
    [StatusRechnung] nvarchar(50) NULL,
    [BenutzerNummer] int NULL,
    [BearbeitetWer] int NULL,
    [BearbeitetWann] datetime NULL,
    [AngelegtWer] int NULL,
    [AngelegtWann] datetime NULL,
    [ArchivDMSGUID] nvarchar(40) NULL,
    [StatusExportRechnung] int NULL
);

CREATE TABLE OP_Bankverbindungen (
    [Nr] int NOT NULL PRIMARY KEY,
    [Name] nvarchar(50) NULL,
    [BLZ] nvarchar(20) NULL,
    [Kontonummer] nvarchar(20) NULL,
    [Auftraggeber] nvarchar(50) NULL,
    [Bankbezeichnung] bit NULL,
    [Kürzel] nvarchar(10) NULL,
    [FIBUKonto] nvarchar(10) NULL,
    [DATEVKonto] nvarchar(10) NULL,
    [Saldo] float NULL,
    [BIC] nvarchar(11) NULL,
    [IBAN] nvarchar(34) NULL
);

CREATE TABLE Firmen_MWSt (
    [Nummer] int NOT NULL PRIMARY KEY,
    [MWSt] float NULL,
    [FKonto] int NULL,
    [VKonto] int NULL,
    [SKonto] int NULL,
    [EKonto] int NULL,
    [MinKonto] int NULL,
    [TRKonto] int NULL,
    [SRKonto] int NULL
);

CREATE TABLE Firmen_ZBed (
    [Nummer] int NOT NULL PRIMARY KEY,
    [Zeitraum1] int NULL,
    [Skonto] float NULL,
    [Zeitraum2] int NULL,
    [Text] nvarchar(255) NULL,
    [DATEVNummer] int NULL
);

CREATE TABLE SKunde_FIBU (
    [KundenNr] nvarchar(7) NOT NULL PRIMARY KEY,
    [Bankeinzug] bit NULL,
    [Rabatt] float NULL,
    [Kontonummer] nvarchar(20) NULL,
    [Bankleitzahl] nvarchar(20) NULL,
    [Bank-Name] nvarchar(50) NULL,
    [ZBed] bit NULL,
    [ZBedText] nvarchar(255) NULL,
    [ZBedSkontoZeit] int NULL,
    [ZBedSkonto] float NULL,
    [ZBedFrist] int NULL,
    [LBed] int NULL,
    [LBedText] nvarchar(255) NULL,
    [MWSt] float NULL,
    [Mahnkunde] bit NULL,
    [Auftragssperre] bit NULL,
    [Limit] float NULL,
    [Preisgruppe] nvarchar(10) NULL,
    [ZuAbschlag] float NULL,
    [Umsatz] float NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [AngelegtWann] datetime NULL,
    [GeändertWer] nvarchar(50) NULL,
    [GeändertWann] datetime NULL,
    [Lohngruppe] int NULL,
    [SVSatz] float NULL,
    [Gegenkonto] int NULL,
    [Privatkunde] bit NULL,
    [IBAN] nvarchar(34) NULL,
    [BIC] nvarchar(11) NULL,
    [PalettenMiete] float NULL,
    [PalettenLadung] float NULL,
    [PalettenAbholung] float NULL,
    [ZBedDATEVNr] int NULL
);

CREATE TABLE SLiefe_FIBU (
    [KundenNr] nvarchar(7) NOT NULL PRIMARY KEY,
    [Bankeinzug] bit NULL,
    [Rabatt] float NULL,
    [Kontonummer] nvarchar(20) NULL,
    [Bankleitzahl] nvarchar(20) NULL,
    [Bank-Name] nvarchar(50) NULL,
    [ZBed] bit NULL,
    [ZBedText] nvarchar(255) NULL,
    [ZBedSkontoZeit] int NULL,
    [ZBedSkonto] float NULL,
    [ZBedFrist] int NULL,
    [LBed] int NULL,
    [LBedText] nvarchar(255) NULL,
    [MWSt] float NULL,
    [Mahnkunde] bit NULL,
    [Auftragssperre] bit NULL,
    [Limit] float NULL,
    [Preisgruppe] nvarchar(10) NULL,
    [ZuAbschlag] float NULL,
    [Umsatz] float NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [AngelegtWann] datetime NULL,
    [GeändertWer] nvarchar(50) NULL,
    [GeändertWann] datetime NULL,
    [Lohngruppe] int NULL,
    [SVSatz] float NULL,
    [Gegenkonto] int NULL,
    [Privatkunde] bit NULL,
    [IBAN] nvarchar(34) NULL,
    [BIC] nvarchar(11) NULL,
    [PalettenMiete] float NULL,
    [PalettenLadung] float NULL,
    [PalettenAbholung] float NULL,
    [ZBedDATEVNr] int NULL
);

-- 048/074/077 (AbgleichVelvelor: working times downloaded from the cloud)

CREATE TABLE Nachka_ZeitwertDownload (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Import] bit NULL,
    [PrjNr] nvarchar(20) NULL,
    [Reparatur] bit NULL,
    [MitarbeiterNr] nvarchar(20) NULL,
    [LohnartNr] nvarchar(20) NULL,
    [Beginn] datetime NULL,
    [Ende] datetime NULL,
    [Tätigkeit] nvarchar(255) NULL,
    [Bemerkung] nvarchar(max) NULL,
    [Quelle] nvarchar(50) NULL,
    [Hinweis_Fehler] nvarchar(max) NULL,
    [Hinweis_Warnung] nvarchar(max) NULL,
    [Hinweis_Zeit] nvarchar(max) NULL,
    [Hinweis_Info] nvarchar(max) NULL,
    [GeprüftAm] datetime NULL,
    [GeprüftVon] nvarchar(50) NULL,
    [DownloadAm] datetime NULL,
    [DownloadVon] nvarchar(50) NULL,
    [ImportiertAm] datetime NULL,
    [ImportiertVon] nvarchar(50) NULL,
    [ID_Zeitwert] int NULL,
    [PosSchluessel] nvarchar(50) NULL,
    [ErstelltAm] datetime NULL,
    [ErstelltVon] nvarchar(50) NULL
);

-- 031 (WinArchivDMSUpdate) and 016 (WinTelefoniePlus: the caller is looked up in every group): the other address
-- groups, the call list and the journal (Tat), picture notes
CREATE TABLE SArchi_Adressen (
    [KundenNr] nvarchar(20) NOT NULL PRIMARY KEY, [Name1] nvarchar(50) NULL, [Straße] nvarchar(50) NULL,
    [PLZ1] nvarchar(10) NULL, [Ort] nvarchar(50) NULL, [UStID] nvarchar(20) NULL, [RecordNr] int NULL,
    [AdressAnrede] nvarchar(25) NULL, [BriefAnsprech] nvarchar(50) NULL, [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL, [Name4] nvarchar(40) NULL, [Postfach] nvarchar(10) NULL, [NKZ] nvarchar(3) NULL,
    [PLZ2] nvarchar(5) NULL, [Telefon1] nvarchar(20) NULL, [Telefon2] nvarchar(20) NULL, [Telefax] nvarchar(20) NULL,
    [Branche] nvarchar(20) NULL, [Notizen] ntext NULL, [AnzahlBaustellen] int NULL, [AngelegtWann] datetime NULL,
    [GeändertWann] datetime NULL, [AngelegtWer] nvarchar(50) NULL, [GeändertWer] nvarchar(50) NULL,
    [EigenKundenNr] nvarchar(10) NULL, [DatanormKZ] nvarchar(5) NULL, [eMail] nvarchar(100) NULL,
    [Homepage] nvarchar(100) NULL, [SAPKundenNr] nvarchar(15) NULL, [Stadtteil] nvarchar(40) NULL,
    [Mobil1] nvarchar(20) NULL, [Mobil2] nvarchar(20) NULL
);
CREATE TABLE SInter_Adressen (
    [KundenNr] nvarchar(20) NOT NULL PRIMARY KEY, [Name1] nvarchar(50) NULL, [Straße] nvarchar(50) NULL,
    [PLZ1] nvarchar(10) NULL, [Ort] nvarchar(50) NULL, [UStID] nvarchar(20) NULL, [RecordNr] int NULL,
    [AdressAnrede] nvarchar(25) NULL, [BriefAnsprech] nvarchar(50) NULL, [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL, [Name4] nvarchar(40) NULL, [Postfach] nvarchar(10) NULL, [NKZ] nvarchar(3) NULL,
    [PLZ2] nvarchar(5) NULL, [Telefon1] nvarchar(20) NULL, [Telefon2] nvarchar(20) NULL, [Telefax] nvarchar(20) NULL,
    [Branche] nvarchar(20) NULL, [Notizen] ntext NULL, [AnzahlBaustellen] int NULL, [AngelegtWann] datetime NULL,
    [GeändertWann] datetime NULL, [AngelegtWer] nvarchar(50) NULL, [GeändertWer] nvarchar(50) NULL,
    [EigenKundenNr] nvarchar(10) NULL, [DatanormKZ] nvarchar(5) NULL, [eMail] nvarchar(100) NULL,
    [Homepage] nvarchar(100) NULL, [SAPKundenNr] nvarchar(15) NULL, [Stadtteil] nvarchar(40) NULL,
    [Mobil1] nvarchar(20) NULL, [Mobil2] nvarchar(20) NULL
);
CREATE TABLE SAdres_Adressen (
    [KundenNr] nvarchar(20) NOT NULL PRIMARY KEY, [Name1] nvarchar(50) NULL, [Straße] nvarchar(50) NULL,
    [PLZ1] nvarchar(10) NULL, [Ort] nvarchar(50) NULL, [UStID] nvarchar(20) NULL, [RecordNr] int NULL,
    [AdressAnrede] nvarchar(25) NULL, [BriefAnsprech] nvarchar(50) NULL, [Name2] nvarchar(40) NULL,
    [Name3] nvarchar(40) NULL, [Name4] nvarchar(40) NULL, [Postfach] nvarchar(10) NULL, [NKZ] nvarchar(3) NULL,
    [PLZ2] nvarchar(5) NULL, [Telefon1] nvarchar(20) NULL, [Telefon2] nvarchar(20) NULL, [Telefax] nvarchar(20) NULL,
    [Branche] nvarchar(20) NULL, [Notizen] ntext NULL, [AnzahlBaustellen] int NULL, [AngelegtWann] datetime NULL,
    [GeändertWann] datetime NULL, [AngelegtWer] nvarchar(50) NULL, [GeändertWer] nvarchar(50) NULL,
    [EigenKundenNr] nvarchar(10) NULL, [DatanormKZ] nvarchar(5) NULL, [eMail] nvarchar(100) NULL,
    [Homepage] nvarchar(100) NULL, [SAPKundenNr] nvarchar(15) NULL, [Stadtteil] nvarchar(40) NULL,
    [Mobil1] nvarchar(20) NULL, [Mobil2] nvarchar(20) NULL
);
CREATE TABLE SKunde_Bilder ([RecordNr] int IDENTITY(1,1) PRIMARY KEY, [Kundennr] nvarchar(20) NULL, [Baustellennr] int NULL,
    [Ansprechnr] int NULL, [Dateiname] nvarchar(255) NULL, [Notizen] nvarchar(max) NULL, [Datum] nvarchar(10) NULL);
CREATE TABLE Projek_Bilder ([PrjNr] nvarchar(20) NULL, [Dateiname] nvarchar(255) NULL, [Notizen] nvarchar(max) NULL);
CREATE TABLE Tat_Anrufliste (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY,
    [KundenNr] nvarchar(20) NULL, [KundenArt] nvarchar(5) NULL, [Datum] datetime NULL,
    [ReparaturNr] nvarchar(20) NULL, [ProjektNr] nvarchar(20) NULL, [BaustellenNr] int NULL, [AnsprechNr] int NULL,
    [Titel] nvarchar(100) NULL, [Notiz] nvarchar(max) NULL, [Benutzer] nvarchar(50) NULL, [TelNrBenutzer] nvarchar(50) NULL,
    [BenutzerNummer] int NULL, [KundenNameOrt] nvarchar(100) NULL, [BenutzerNrRueckruf] int NULL, [DatumRueckruf] datetime NULL,
    [TelefonNummer] nvarchar(50) NULL, [Status] nvarchar(20) NULL, [CallGUID] nvarchar(36) NULL, [AnrufID] int NULL,
    [AnruflisteGUID] nvarchar(36) NULL, [ErstelltAm] datetime NULL, [BearbeitetAm] datetime NULL,
    [ErstelltVon] nvarchar(50) NULL, [BearbeitetVon] nvarchar(50) NULL
);
CREATE TABLE [Tat_Tätigkeiten] (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY,
    [KundenNr] nvarchar(20) NULL, [KundenArt] nvarchar(5) NULL, [KundenAdr] nvarchar(255) NULL, [Datum] datetime NULL,
    [Uhrzeit] datetime NULL, [Titel] nvarchar(100) NULL, [Tätigkeit] nvarchar(max) NULL, [ReparaturNr] nvarchar(20) NULL,
    [ReparaturSuchwort] nvarchar(50) NULL, [ProjektNr] nvarchar(20) NULL, [ProjektSuchwort] nvarchar(50) NULL,
    [BaustellenNr] int NULL, [BaustellenSuchwort] nvarchar(50) NULL, [BaustellenAdr] nvarchar(255) NULL, [AnsprechNr] int NULL,
    [AnsprechName] nvarchar(50) NULL, [AnsprechAbteilung] nvarchar(20) NULL, [Mitarbeiter] nvarchar(50) NULL, [LfdNr] int NULL,
    [DateiName] nvarchar(255) NULL, [RecordNrVorUmstellung] int NULL, [DateiNameAlt] nvarchar(255) NULL,
    [Direktdruck] bit NULL, [DokuQuelle] nvarchar(50) NULL, [KeinZeitstempel] bit NULL
);

-- 104/060 EvdaVel synchro: the project masks as PrjVormaskeRepository/RepVormaskeRepository read them, work progress,
-- planner data and vehicles
ALTER TABLE Projek_Vormaske ADD [Erledigt] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Lohngruppe] int NULL;
ALTER TABLE Projek_Vormaske ADD [Materialgruppe] int NULL;
ALTER TABLE Projek_Vormaske ADD [Fremdgruppe] int NULL;
ALTER TABLE Projek_Vormaske ADD [Bestellzeichen] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AnschreibenAngebot] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [SchlußtextAngebot] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AnschreibenAuftragsbest] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [SchlußtextAuftragsbest] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AnschreibenRechnung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [SchlußtextRechnung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [MWSt] float NULL;
ALTER TABLE Projek_Vormaske ADD [Werbezeilen1] bit NULL;
ALTER TABLE Projek_Vormaske ADD [Werbezeilen2] bit NULL;
ALTER TABLE Projek_Vormaske ADD [Endwert] float NULL;
ALTER TABLE Projek_Vormaske ADD [RechnungsNr] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [RechnungsDatum] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [GutschriftNr] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [ZBedSkontoZeit] int NULL;
ALTER TABLE Projek_Vormaske ADD [ZBedSkonto] float NULL;
ALTER TABLE Projek_Vormaske ADD [ZBedFrist] int NULL;
ALTER TABLE Projek_Vormaske ADD [ZBedText] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [LBed] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AuszuführendeArbeiten] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Lieferung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Material] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Zeit] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Bemerkung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Fahrtpauschale] bit NULL;
ALTER TABLE Projek_Vormaske ADD [PosStart] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [PosErhöhen] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [TitelStart] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [TitelErhöhen] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [GewerkStart] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [GewerkErhöhen] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [LosStart] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [LosErhöhen] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AutoNr] bit NULL;
ALTER TABLE Projek_Vormaske ADD [GAEBIMPOFile] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Wiedervorlage] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [Technischer Leiter] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Auftragseingang] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [AusführungGeplantVon] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [AusführungGeplantBis] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [AbnahmeAm] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [AusführungIstVon] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [AusführungIstBis] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [Volumen] float NULL;
ALTER TABLE Projek_Vormaske ADD [Angebotsabgabe] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [Zuschlagsfrist] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [Wetterabhängig] int NULL;
ALTER TABLE Projek_Vormaske ADD [DruckNotizAngebot] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [DruckNotizAuftragsbest] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [DruckNotizRechnung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AuslBetrag] float NULL;
ALTER TABLE Projek_Vormaske ADD [AuslBerechnung] int NULL;
ALTER TABLE Projek_Vormaske ADD [LohnMatgruppenausLV] bit NULL;
ALTER TABLE Projek_Vormaske ADD [Rundung] int NULL;
ALTER TABLE Projek_Vormaske ADD [Streckenpreis] bit NULL;
ALTER TABLE Projek_Vormaske ADD [DBVersion] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [KorrekturNotwendig] int NULL;
ALTER TABLE Projek_Vormaske ADD [Gebäudebezeichnung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Verfügungsbetrag] float NULL;
ALTER TABLE Projek_Vormaske ADD [SAPAngebotsNr] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AnsprechpartnerNr] int NULL;
ALTER TABLE Projek_Vormaske ADD [Kontierungsobjekt] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [LetztenPreisVerwenden] bit NULL;
ALTER TABLE Projek_Vormaske ADD [Musterprojekt] bit NULL;
ALTER TABLE Projek_Vormaske ADD [Gebäudetyp] int NULL;
ALTER TABLE Projek_Vormaske ADD [ProjektGesperrt] bit NULL;
ALTER TABLE Projek_Vormaske ADD [ZeitZuschlag] float NULL;
ALTER TABLE Projek_Vormaske ADD [Projektgruppe] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [GewaehrleistungProz] float NULL;
ALTER TABLE Projek_Vormaske ADD [GewaehrleistungBez] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [GewaehrleistungDatum] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [MareonJobERP] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [MareonEP] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AnschreibenDeckblattAngebot] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AnschreibenDeckblattRechnung] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Privatkunde] int NULL;
ALTER TABLE Projek_Vormaske ADD [AktVariante] int NULL;
ALTER TABLE Projek_Vormaske ADD [HStadtteil] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [Kostenstelle] int NULL;
ALTER TABLE Projek_Vormaske ADD [ObjektwertPlan] float NULL;
ALTER TABLE Projek_Vormaske ADD [KurztextWV] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [LieferDatum] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [AnschreibenDeckblattAuftragsbest] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [AngebotGueltigDatum] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [MareonUNR] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [MareonSubUNR] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [MareonPN] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [MareonSchaetzkosten] float NULL;
ALTER TABLE Projek_Vormaske ADD [MareonChangeDate] datetime NULL;
ALTER TABLE Projek_Vormaske ADD [MareonInvoiceNr] nvarchar(255) NULL;
ALTER TABLE Projek_Vormaske ADD [MareonAuftragsart] int NULL;
ALTER TABLE Repara_Vormaske ADD [LieferungText] nvarchar(255) NULL;
ALTER TABLE Repara_Vormaske ADD [LieferungDatum] datetime NULL;


CREATE TABLE Projek_Arbeitsfortschritt (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PrjNr] nvarchar(20) NULL,
    [Variante] int NULL,
    [PosSchluessel] nvarchar(50) NULL,
    [Tagesdatum] datetime NULL,
    [Reihenfolge] int NULL,
    [AnzahlMitarbeiter] int NULL,
    [Stunden] float NULL,
    [Prozent] float NULL,
    [ErstelltAm] datetime NULL,
    [ErstelltVon] nvarchar(100) NULL,
    [BearbeitetAm] datetime NULL,
    [BearbeitetVon] nvarchar(100) NULL
);

CREATE TABLE Plan_Projektdaten (
    [GUID] nvarchar(40) NULL,
    [PrjNr] nvarchar(20) NULL,
    [Datum] datetime NULL,
    [FM_Index] int NULL,
    [Nummer] nvarchar(10) NULL,
    [Dauer] int NULL,
    [BL] bit NULL,
    [TL] bit NULL,
    [VM] bit NULL,
    [NM] bit NULL,
    [Typ] nvarchar(10) NULL,
    [BZPGUID] nvarchar(40) NULL,
    [Bezeichnung] nvarchar(100) NULL,
    [Reparatur] bit NULL,
    [PlanerEdit] datetime NULL,
    [StdPrjIndex] int NULL
);

CREATE TABLE Plan_Fahrzeuge_Maschinen (
    [FM_Index] int NULL,
    [Bezeichnung] nvarchar(40) NULL,
    [FahrerNummer] nvarchar(10) NULL,
    [TomTomID] nvarchar(50) NULL,
    [Anzeigen] bit NULL,
    [Nummer] int NULL,
    [Notizen] nvarchar(max) NULL,
    [Defekt] bit NULL,
    [Erinnerung] datetime NULL,
    [BildPfad] nvarchar(255) NULL,
    [Anschaffungsdatum] datetime NULL,
    [SerienNr] nvarchar(50) NULL,
    [BezugsQuelle] nvarchar(100) NULL,
    [GarantieEnde] datetime NULL,
    [Zubehör] nvarchar(max) NULL
);

-- 017 (ÖNORM import) and 014 (WinCAD 3D measurement import): the measurements of the positions (as 106 DBUpdate
-- creates them from IstMengenText); 017 clears the project's items when it has no positions left
CREATE TABLE Projek_Aufmass (
    [RecordNr] int IDENTITY(1,1) NOT NULL,
    [PrjNr] nvarchar(8) NULL,
    [AufmassNr] int NULL,
    [Bezeichnung] nvarchar(40) NULL
);
CREATE TABLE Projek_AufmassPositionen (
    [RecordNr] int IDENTITY(1,1) NOT NULL,
    [PrjNr] nvarchar(8) NULL,
    [AufmassNr] int NULL,
    [Schluessel] nvarchar(32) NULL,
    [Zeile] int NULL,
    [Bezeichnung] ntext NULL,
    [Ort1] nvarchar(40) NULL,
    [Ort2] nvarchar(40) NULL,
    [Berechnung] ntext NULL,
    [Benutzer] nvarchar(50) NULL,
    [DatumAenderung] datetime NULL
);
CREATE TABLE PLeist_Stammdaten (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LeistNr] nvarchar(255) NULL
);
CREATE TABLE PLeist_Bilder2 (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LeistNr] nvarchar(255) NULL
);

-- 075 WinRTFLight: the picture notes (RTF) of a project or repair
CREATE TABLE Plan_RTF (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PrjNr] nvarchar(20) NULL,
    [Reparatur] bit NULL,
    [NotizenBildDoku] nvarchar(max) NULL
);

-- 118 WinRTF: the master cover letters and closing texts of projects
CREATE TABLE Projek_Anschreiben (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Suchbegriff] nvarchar(255) NULL,
    [Text] nvarchar(max) NULL
);
CREATE TABLE [Projek_Schlußtext] (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Suchbegriff] nvarchar(255) NULL,
    [Text] nvarchar(max) NULL
);

-- 021 (WinControl: device check-out/in, locks and alarms; columns as 002's TableDefinitions)
CREATE TABLE [Plan_GeräteVerwaltung] (
    [GUID] nvarchar(50) NULL,
    [FM_Index] bigint NULL,
    [Nummer] varchar(10) NULL,
    [CheckOut] datetime NULL,
    [CheckIn] datetime NULL,
    [PrjNr] varchar(8) NULL,
    [Reparatur] bit NULL,
    [Notizen] nvarchar(100) NULL,
    [Sperre] bit NOT NULL,
    [Alarm] datetime NULL,
    [Auftrag] nvarchar(15) NULL
);

-- 036 InfoDB (InfoDBGrid, 130's InfoDB reports): the configured info fields and the values entered per record
CREATE TABLE InfoDB_Konfiguration (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bereich nvarchar(50) NULL,
    Datenfeld nvarchar(100) NULL,
    Druckfeld nvarchar(100) NULL,
    Datentyp nvarchar(50) NULL,
    Auswahlfelder nvarchar(max) NULL,
    Pflichtfeld bit NULL,
    Kopfzeilenfeld bit NULL,
    ReihenfolgeNr int NULL,
    TextzeilenAnzahl int NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL,
    Gelöscht bit NULL,
    KonfigurationGUID nvarchar(32) NULL
);

CREATE TABLE InfoDB_EingabeWerte (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    KonfigurationGUID nvarchar(32) NULL,
    Bereich nvarchar(50) NULL,
    Nr nvarchar(20) NULL,
    Wert nvarchar(max) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

-- 127 (Preis-Upload: order positions and their supplier rows, BestellPositionRepository / BestellLieferantRepository)
CREATE TABLE Bestell_Positionen (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BestellNr] nvarchar(8) NULL,
    [PosNr] int NULL,
    [PosArt] nvarchar(1) NULL,
    [Nr] nvarchar(20) NULL,
    [Kurztext] nvarchar(80) NULL,
    [Langtext] ntext NULL,
    [Menge] float NULL,
    [Einheit] nvarchar(6) NULL,
    [Preiseinheit] int NULL,
    [LieferDatum] datetime NULL
);
CREATE TABLE Bestell_Lieferanten (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BestellPosNr] int NULL,
    [PosNr] int NULL,
    [LieferantNr] nvarchar(7) NULL,
    [LieferNr] nvarchar(20) NULL,
    [PreisProEinheit] float NULL,
    [LieferantName] nvarchar(50) NULL,
    [LieferDatum] datetime NULL,
    [Bevorzugt] bit NULL,
    [Menge] float NULL,
    [Angefragt] bit NULL,
    [Bestellt] bit NULL,
    [Teilmengen] bit NULL,
    [Preiseinheit] int NULL
);

-- 095 (Chef-Info-System: project evaluation) and 119 (Infocenter): project results, invoices, wages, the project's
-- wage/material calculation groups, the booked wage, material and subcontractor values
CREATE TABLE Projek_Projektergebnis (
    [PrjNr] nvarchar(9) NOT NULL PRIMARY KEY,
    [Soll_StdProjekt] float NULL, [Soll_TageProjekt] float NULL, [Soll_KostenLohn] float NULL, [Soll_KostenMaterial] float NULL,
    [Soll_KostenFremd] float NULL, [Soll_KostenGesamt] float NULL, [Soll_GewinnLohn] float NULL, [Soll_GewinnMaterial] float NULL,
    [Soll_GewinnFremd] float NULL, [Soll_GewinnGesamt] float NULL, [Soll_LohnGemeinkosten] float NULL,
    [Soll_MaterialGemeinkosten] float NULL, [Soll_FremdGemeinkosten] float NULL,
    [Ist_StdProjekt] float NULL, [Ist_TageProjekt] float NULL, [Ist_KostenLohn] float NULL, [Ist_KostenMaterial] float NULL,
    [Ist_KostenFremd] float NULL, [Ist_KostenGesamt] float NULL, [Ist_GewinnLohn] float NULL, [Ist_GewinnMaterial] float NULL,
    [Ist_GewinnFremd] float NULL, [Ist_GewinnGesamt] float NULL, [Ist_LohnGemeinkosten] float NULL,
    [Ist_MaterialGemeinkosten] float NULL, [Ist_FremdGemeinkosten] float NULL,
    [HauptLVWert] float NULL, [NachtragsWert] float NULL, [Ausloese] float NULL, [PauschPreis] float NULL, [KalkPreis] float NULL,
    [Ist_Ausloese] float NULL, [Soll_Ausloese] float NULL, [Lohnanteil] float NULL, [Mitarbeiter] int NULL
);
CREATE TABLE Rechaus_Rechnungen (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Datum] datetime NULL,
    [KundenNr] nvarchar(7) NULL,
    [KundenName] nvarchar(50) NULL,
    [KundenOrt] nvarchar(50) NULL,
    [RechAdr] nvarchar(255) NULL,
    [RepPrj] nvarchar(1) NULL,
    [RepPrjNr] nvarchar(9) NULL,
    [RechnungsNr] nvarchar(8) NULL,
    [Rechnungsart] nvarchar(50) NULL,
    [Nettobetrag] float NULL,
    [MWSt] float NULL,
    [LoeschMarker] int NULL
);
CREATE TABLE SMitarb_Lohndaten (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Nummer] nvarchar(4) NULL,
    [StdLohnAkt] float NULL,
    [StdLohnBisher] float NULL,
    [StdLohnBisherGueltigBis] datetime NULL,
    [StdLohnNeu] float NULL,
    [StdLohnNeuGueltigAb] datetime NULL,
    [Praemienlohn] int NULL,
    [Gehalt] float NULL
);
CREATE TABLE Projek_LohnKalkProjekt (
    [PrjNr] nvarchar(9) NULL,
    [Nummer] int NULL,
    [Bezeichnung] nvarchar(50) NULL,
    [BezLohn] float NULL,
    [VerLohn] float NULL,
    [DefaultLohngruppe] bit NULL,
    [FixeLGK] float NULL,
    [Gemeinkosten] float NULL,
    [Gewinn] float NULL
);
CREATE TABLE Projek_MatKalkProjekt (
    [PrjNr] nvarchar(9) NULL,
    [Nummer] int NULL,
    [Bezeichnung] nvarchar(50) NULL,
    [Gemeinkosten] float NULL,
    [Gewinn] float NULL,
    [DefaultMatgruppe] bit NULL,
    [FixeMGK] float NULL
);
CREATE TABLE Nachka_Lohnwerte (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Datum] datetime NULL,
    [PrjNr] nvarchar(9) NULL,
    [MitarbeiterRecNr] int NULL,
    [Reparatur] bit NULL,
    [ZeitKommt] datetime NULL,
    [ZeitGeht] datetime NULL,
    [Taetigkeit] nvarchar(255) NULL,
    [Taetigkeit2] nvarchar(255) NULL,
    [ImpoZeitApp] bit NULL,
    [LohnartRecNr_1] int NULL, [LohnartRecNr_2] int NULL, [LohnartRecNr_3] int NULL, [LohnartRecNr_4] int NULL,
    [LohnartRecNr_5] int NULL, [LohnartRecNr_6] int NULL, [LohnartRecNr_7] int NULL, [LohnartRecNr_8] int NULL,
    [LohnartRecNr_9] int NULL, [LohnartRecNr_10] int NULL,
    [Stunden_1] float NULL, [Stunden_2] float NULL, [Stunden_3] float NULL, [Stunden_4] float NULL, [Stunden_5] float NULL,
    [Stunden_6] float NULL, [Stunden_7] float NULL, [Stunden_8] float NULL, [Stunden_9] float NULL, [Stunden_10] float NULL
);
-- 123 (OPVerbuchenTempLib, booking of 090 ProfiBuchen): post-calculation rows of a supplier invoice, material values
-- and third-party services per project (Nachka_Materialwerte, Nachka_Fremdleistung; RecordNr is given by the database)
CREATE TABLE Nachka_Materialwerte (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Datum] datetime NULL,
    [PrjNr] nvarchar(20) NULL,
    [Nr] nvarchar(50) NULL,
    [PosArt] nvarchar(1) NULL,
    [Langtext] nvarchar(max) NULL,
    [VK] float NULL,
    [Rabatt] float NULL,
    [EK] float NULL,
    [Menge] float NULL,
    [MengenEinheit] nvarchar(20) NULL,
    [Summe] float NULL,
    [ImpoFIBU] bit NULL,
    [Titel] nvarchar(50) NULL,
    [PosNr] nvarchar(50) NULL,
    [PrjRecNr] int NULL,
    [ImportDatum] nvarchar(50) NULL,
    [ImportFirma] int NULL,
    [Reparatur] bit NULL,
    [Preiseinheit] int NULL,
    [Rapport] bit NULL,
    [ArchivDMSGUID] nvarchar(40) NULL,
    [PosNrNeu] nvarchar(50) NULL,
    [OPLieferantenBuchungsNr] int NULL
);

CREATE TABLE Nachka_Fremdleistung (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Datum] datetime NULL,
    [PrjNr] nvarchar(20) NULL,
    [Subunternehmer] nvarchar(50) NULL,
    [RechnungNr] nvarchar(50) NULL,
    [RechnungBetrag] float NULL,
    [Notizen] nvarchar(max) NULL,
    [Titel] nvarchar(50) NULL,
    [PosNr] nvarchar(50) NULL,
    [PrjRecNr] int NULL,
    [Reparatur] bit NULL,
    [ImpoFIBU] bit NULL,
    [ArchivDMSGUID] nvarchar(40) NULL,
    [PosNrNeu] nvarchar(50) NULL,
    [OPLieferantenBuchungsNr] int NULL
);

-- 095: the monthly business figures (BWA) and the planner's projects that the weekly plan joins (columns as 002's
-- TableDefinitions)
CREATE TABLE Projek_BWA (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Datum] datetime NULL,
    [Monat] int NULL,
    [Jahr] int NULL,
    [Erloese] float NULL,
    [Material] float NULL,
    [Fremdleistung] float NULL,
    [Maschinenkosten] float NULL,
    [Gesamtkosten] float NULL,
    [NeutralAufwand] float NULL,
    [NeutralErtrag] float NULL,
    [SonstigeErloese] float NULL,
    [KalkKosten] float NULL,
    [ProduktivStunden] float NULL
);
CREATE TABLE Plan_BZP_Projekte (
    [PrjNr] varchar(8) NOT NULL,
    [PrjBezeichnung] varchar(255) NOT NULL,
    [PrjBeginn] datetime NULL,
    [PrjEndeKalk] datetime NULL,
    [PrjEndeFix] datetime NULL,
    [Kunde] varchar(50) NULL,
    [KundenNr] varchar(10) NULL,
    [Suchbegriff] varchar(50) NULL,
    [Telefon] varchar(50) NULL,
    [Aktiviert] bit NOT NULL,
    [Reparatur] bit NOT NULL,
    [BauleiterPersNr] varchar(8) NULL,
    [LKZ] varchar(5) NULL,
    [PLZ] varchar(5) NULL,
    [Synchronisierung] bit NULL,
    [Sonderfall] int NULL,
    [InAktivGültigAb] datetime NULL,
    [NachtragSchlüssel] ntext NULL,
    [StundenImport] float NULL,
    [Pinned] bit NULL,
    [Arbeitsauftrag] bit NULL
);
-- 059 WinPlaner: the standard projects (absences such as sickness, vacation, school, repair; columns as 002's TableDefinitions)
CREATE TABLE Plan_BZP_ProjekteStandard (
    [StdPrjIndex] bigint NULL,
    [Bezeichnung] varchar(40) NOT NULL,
    [KurzBezeichnung] varchar(5) NOT NULL,
    [GültigMitarbeiter] bit NULL,
    [GültigFahrzeugGerät] bit NULL,
    [Fix] bit NOT NULL,
    [LA_Nummer] varchar(4) NULL
);

-- 119 IxtaRex (Infocenter), 130 WinReport (PDF forms of a project) and 020 WinArchiv (Wiedervorlage): the reminders of activities, calls (kind 6) and projects/repairs (kinds 1-5)
CREATE TABLE Tat_Erinnerungen (
    [TatNr] int IDENTITY(1,1) PRIMARY KEY,
    [Datum] datetime NULL,
    [Erinnerungsart] int NULL,
    [Mitarbeiter] nvarchar(50) NULL,
    [ProjektNr] nvarchar(20) NULL,
    [Reparatur] bit NULL,
    [RecNrTaetigkeiten] int NULL,
    [AnruflisteGUID] nvarchar(36) NULL
);

-- 090 (ProfiBuchen): the DATEV accounts a supplier invoice is booked to (Skontokonto: the cash-discount accounts)
CREATE TABLE OP_DatevKonten2 (
    [KontoNr] nvarchar(20) NOT NULL PRIMARY KEY,
    [Bezeichnung] nvarchar(100) NULL,
    [Buchungsschlüssel] nvarchar(10) NULL,
    [MWSt] float NULL,
    [Skontokonto] bit NULL
);

-- 091 PlanerVorplanung (and the planner): staff, planner projects (PR_INDEX from 2000; 1000-1999 absences) and the
-- planned employee days (MA_INDEX 3998: pre-planning)
CREATE TABLE Plan_Mitarbeiter (
    [MA_INDEX] int NOT NULL PRIMARY KEY,
    [MA_NUMMER] nvarchar(10) NULL,
    [Bezeichnung] nvarchar(100) NULL,
    [Anzeigen] bit NULL
);

CREATE TABLE Plan_Projekte (
    [PR_INDEX] int NOT NULL PRIMARY KEY,
    [PR_NUMMER] nvarchar(20) NULL,
    [BEZEICHNUNG] nvarchar(100) NULL,
    [Anzeigen] bit NULL,
    [Reparatur] bit NULL
);

CREATE TABLE Plan_Planung_Mitarbeiter (
    [PR_INDEX] int NOT NULL,
    [MA_INDEX] int NOT NULL,
    [DATUM] datetime NOT NULL
);

-- 059 WinPlaner and 099 Infoboard: the start time of a project's day, the day's notes per project and of the day,
-- the construction phases of the projects, the crews (Kolonnen) and their members (columns as 002's TableDefinitions)
CREATE TABLE Plan_Kolonne (
    [KO_Index] bigint NOT NULL,
    [Bezeichnung] nvarchar(40) NOT NULL,
    [Kurzbezeichnung] nvarchar(3) NOT NULL,
    [Farbe] nvarchar(20) NULL
);
CREATE TABLE Plan_Kolonne_Mitarbeiter (
    [KO_Index] bigint NOT NULL,
    [Nummer] varchar(10) NULL,
    [Bau_Leiter] bit NOT NULL,
    [Techn_Leiter] bit NOT NULL
);
CREATE TABLE Plan_Notizen (
    [Datum] datetime NOT NULL,
    [Notizen] ntext NULL
);
CREATE TABLE Plan_BZP_Bauphasen (
    [PrjNr] varchar(8) NOT NULL,
    [Bauphase] bigint NOT NULL,
    [Bezeichnung] varchar(100) NULL,
    [Dauer] bigint NOT NULL,
    [MitarbeiterAnzahl] bigint NOT NULL,
    [Aufwand] bigint NOT NULL,
    [Beginn] datetime NOT NULL,
    [VorgängerBauphase] bigint NULL,
    [Verzug] smallint NULL,
    [MitarbeiterNachkalk] varchar(300) NULL,
    [FahrzeugeMaschinen] varchar(100) NULL,
    [Bemerkung] varchar(255) NULL,
    [UnterbrechungGUID] varchar(50) NULL,
    [SamstagArbeit] bit NULL,
    [Fremdleistung] bit NULL,
    [Reparatur] bit NULL,
    [BZPGUID] varchar(50) NULL,
    [PA_Index] bigint NULL,
    [KO_Index] bigint NULL,
    [Gerüst] bit NULL,
    [ArbeitsStd] float NULL
);
CREATE TABLE Plan_ProjektStart (
    [DatumZeit] datetime NOT NULL,
    [PrjNr] varchar(8) NOT NULL,
    [Reparatur] bit NOT NULL
);
CREATE TABLE Plan_Zusatz_Info (
    [Datum] datetime NOT NULL,
    [PrjNr] varchar(8) NOT NULL,
    [Wetter] ntext NULL,
    [Notizen] ntext NULL,
    [ZusatzInfoboard] varchar(100) NULL,
    [ArbeitsNotizen] ntext NULL
);

-- 150 WinGALLENEX (and 062 WinBZP): work orders, their categories and their dates on the planning board
CREATE TABLE ArbAuf_Rubriken (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ArbAufRubrikGUID] nvarchar(40) NULL,
    [Bezeichnung] nvarchar(100) NULL,
    [Farbe] nvarchar(20) NULL,
    [KurzBezeichnung] nvarchar(20) NULL
);

CREATE TABLE ArbAuf_Arbeitsauftraege (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ArbeitsauftragGUID] nvarchar(40) NULL,
    [DokumentGUID] nvarchar(40) NULL,
    [ArbAufRubrikGUID] nvarchar(40) NULL,
    [AdresseKey] nvarchar(50) NULL,
    [AuftragKey] nvarchar(50) NULL
);

CREATE TABLE ArbAuf_Termine (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ArbAufTerminGUID] nvarchar(40) NULL,
    [ArbeitsauftragGUID] nvarchar(40) NULL,
    [DatumZeit] datetime NULL
);

-- 129 GoogleMapsBemassung: measured lines and pictures of an address, per address group (SKunde_Bilder above)
CREATE TABLE SKunde_BemassungsLinien (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY, [KundenNr] nvarchar(20) NULL, [BaustellenNr] int NULL,
    [Bezeichnung] nvarchar(100) NULL, [Laenge] float NULL, [NeigungsWinkel] float NULL,
    [StartpunktBreitengrad] float NULL, [StartpunktIndex] int NULL, [StartpunktLaengengrad] float NULL,
    [EndpunktBreitengrad] float NULL, [EndpunktIndex] int NULL, [EndpunktLaengengrad] float NULL, [Auswahl] bit NULL
);
CREATE TABLE SInter_BemassungsLinien (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY, [KundenNr] nvarchar(20) NULL, [BaustellenNr] int NULL,
    [Bezeichnung] nvarchar(100) NULL, [Laenge] float NULL, [NeigungsWinkel] float NULL,
    [StartpunktBreitengrad] float NULL, [StartpunktIndex] int NULL, [StartpunktLaengengrad] float NULL,
    [EndpunktBreitengrad] float NULL, [EndpunktIndex] int NULL, [EndpunktLaengengrad] float NULL, [Auswahl] bit NULL
);
CREATE TABLE SLiefe_BemassungsLinien (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY, [KundenNr] nvarchar(20) NULL, [BaustellenNr] int NULL,
    [Bezeichnung] nvarchar(100) NULL, [Laenge] float NULL, [NeigungsWinkel] float NULL,
    [StartpunktBreitengrad] float NULL, [StartpunktIndex] int NULL, [StartpunktLaengengrad] float NULL,
    [EndpunktBreitengrad] float NULL, [EndpunktIndex] int NULL, [EndpunktLaengengrad] float NULL, [Auswahl] bit NULL
);
CREATE TABLE SArchi_BemassungsLinien (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY, [KundenNr] nvarchar(20) NULL, [BaustellenNr] int NULL,
    [Bezeichnung] nvarchar(100) NULL, [Laenge] float NULL, [NeigungsWinkel] float NULL,
    [StartpunktBreitengrad] float NULL, [StartpunktIndex] int NULL, [StartpunktLaengengrad] float NULL,
    [EndpunktBreitengrad] float NULL, [EndpunktIndex] int NULL, [EndpunktLaengengrad] float NULL, [Auswahl] bit NULL
);
CREATE TABLE SAdres_BemassungsLinien (
    [RecordNr] int IDENTITY(1,1) PRIMARY KEY, [KundenNr] nvarchar(20) NULL, [BaustellenNr] int NULL,
    [Bezeichnung] nvarchar(100) NULL, [Laenge] float NULL, [NeigungsWinkel] float NULL,
    [StartpunktBreitengrad] float NULL, [StartpunktIndex] int NULL, [StartpunktLaengengrad] float NULL,
    [EndpunktBreitengrad] float NULL, [EndpunktIndex] int NULL, [EndpunktLaengengrad] float NULL, [Auswahl] bit NULL
);
CREATE TABLE SInter_Bilder ([RecordNr] int IDENTITY(1,1) PRIMARY KEY, [Kundennr] nvarchar(20) NULL, [Baustellennr] int NULL,
    [Ansprechnr] int NULL, [Dateiname] nvarchar(255) NULL, [Notizen] nvarchar(max) NULL, [Datum] nvarchar(10) NULL);
CREATE TABLE SLiefe_Bilder ([RecordNr] int IDENTITY(1,1) PRIMARY KEY, [Kundennr] nvarchar(20) NULL, [Baustellennr] int NULL,
    [Ansprechnr] int NULL, [Dateiname] nvarchar(255) NULL, [Notizen] nvarchar(max) NULL, [Datum] nvarchar(10) NULL);
CREATE TABLE SArchi_Bilder ([RecordNr] int IDENTITY(1,1) PRIMARY KEY, [Kundennr] nvarchar(20) NULL, [Baustellennr] int NULL,
    [Ansprechnr] int NULL, [Dateiname] nvarchar(255) NULL, [Notizen] nvarchar(max) NULL, [Datum] nvarchar(10) NULL);
CREATE TABLE SAdres_Bilder ([RecordNr] int IDENTITY(1,1) PRIMARY KEY, [Kundennr] nvarchar(20) NULL, [Baustellennr] int NULL,
    [Ansprechnr] int NULL, [Dateiname] nvarchar(255) NULL, [Notizen] nvarchar(max) NULL, [Datum] nvarchar(10) NULL);
