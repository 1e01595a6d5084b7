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
    PrjNr nvarchar(20) NULL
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
    AngelegtWer nvarchar(50) NULL
);

CREATE TABLE SArtik_Lieferantendaten (
    ArtikelNr nvarchar(30) NOT NULL
);

CREATE TABLE SLeist_Stammdaten (
    LeistNr nvarchar(20) NOT NULL PRIMARY KEY,
    AngelegtWer nvarchar(50) NULL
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
    [RecordNr] int IDENTITY(1,1) NOT NULL,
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

-- 064 (DMS API callbacks: address and search term of an order)

CREATE TABLE Projek_Vormaske (
    [PrjNr] nvarchar(20) NULL,
    [HNr] nvarchar(20) NULL,
    [PrjSuchbegriff] nvarchar(100) NULL
);

CREATE TABLE Repara_Vormaske (
    [RepNr] nvarchar(20) NULL,
    [HNr] nvarchar(20) NULL,
    [RepSuchbegriff] nvarchar(100) NULL
);
