-- EvdaVel cloud database ("EvdaVelCloud"; ConnectionSettings.WebServerConnectionString of 057 points at it):
-- one table per Web* model of 003 (columns as its properties), read and written by 057's EvdaVelService.

CREATE TABLE [Registrierung] (
    [GeräteID] nvarchar(50) NULL,
    [Aktiv] bit NULL,
    [DeviceID] nvarchar(50) NULL,
    [DeviceName] nvarchar(255) NULL,
    [Firma] nvarchar(50) NULL,
    [KundeNr] nvarchar(10) NULL,
    [Nr] nvarchar(5) NULL,
    [Mail] nvarchar(50) NULL,
    [Strasse] nvarchar(50) NULL,
    [Ort] nvarchar(50) NULL,
    [PLZ] nvarchar(5) NULL,
    [Telefon] nvarchar(20) NULL,
    [DemoModus] bit NULL,
    [DemoStichtag] datetime NULL,
    [LizenzAnzahl] int NULL,
    [RegKeyCode] nvarchar(6) NULL,
    [RegKeyCodeRegister] nvarchar(8) NULL,
    [RegKeyTransmitted] bit NULL,
    [LizenzInit] nvarchar(8) NULL,
    [RegistriertAm] datetime NULL,
    [BearbeitetVon] nvarchar(20) NULL,
    [BearbeitetAm] datetime NULL,
    [Bemerkung] nvarchar(100) NULL,
    [LizenzÄnderung] datetime NULL,
    [ID_MitarbeiterFilter] int NULL,
    [AppCode] nvarchar(1) NULL,
    [FirmenNr] int NULL,
    [PhotoExport] int NULL,
    [DisplayGPSMap] bit NULL,
    [LizenzAlarm] bit NULL
);

CREATE TABLE [Projekte] (
    [FirmenNr] int NULL,
    [ID_Projekt] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [KundeNr] nvarchar(10) NULL,
    [PrjNr] nvarchar(8) NULL,
    [Reparatur] bit NULL,
    [ImportDatum] datetime NULL,
    [Name1] nvarchar(50) NULL,
    [Name2] nvarchar(50) NULL,
    [Name3] nvarchar(50) NULL,
    [Name4] nvarchar(50) NULL,
    [IsMaster] bit NULL,
    [Suchbegriff] nvarchar(50) NULL,
    [Strasse] nvarchar(30) NULL,
    [LKZ] nvarchar(5) NULL,
    [PLZ] nvarchar(6) NULL,
    [Ort] nvarchar(30) NULL,
    [BauAdresse] nvarchar(max) NULL,
    [KundeNr2] nvarchar(10) NULL,
    [BauNr] nvarchar(50) NULL,
    [Telefon1] nvarchar(50) NULL,
    [Telefon2] nvarchar(50) NULL,
    [BauTelefon] nvarchar(50) NULL,
    [Mobil1] nvarchar(50) NULL,
    [Mobil2] nvarchar(50) NULL,
    [EMail] nvarchar(100) NULL,
    [ErstelltVon] nvarchar(100) NULL,
    [ErstelltAm] datetime NULL,
    [BearbeitetVon] nvarchar(100) NULL,
    [BearbeitetAm] datetime NULL,
    -- 122 PhotoAppSynchro: the DachApp status and the DachApp XML of the project upload
    [DachAppStatus] nvarchar(1) NULL,
    [XMLContent] nvarchar(max) NULL
);

CREATE TABLE [Positionen] (
    [ID_Position] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ID_Projekt] int NULL,
    [KundeNr] nvarchar(10) NULL,
    [FirmenNr] int NULL,
    [PrjNr] nvarchar(8) NULL,
    [Variante] int NULL,
    [Schluessel] nvarchar(32) NULL,
    [PosNr] nvarchar(20) NULL,
    [PosArt] nvarchar(1) NULL,
    [Bezeichnung] nvarchar(255) NULL,
    [Text] nvarchar(max) NULL,
    [Mengeneinheit] nvarchar(10) NULL,
    [SollMenge] float NULL,
    [IstMenge] float NULL,
    [Fertigstellungsgrad] float NULL,
    [ErstelltAm] datetime NULL,
    [ErstelltVon] nvarchar(100) NULL,
    [BearbeitetAm] datetime NULL,
    [BearbeitetVon] nvarchar(100) NULL
);

CREATE TABLE [Arbeitsfortschritte] (
    [ID_Arbeitsfortschritt] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ID_Position] int NULL,
    [KundeNr] nvarchar(10) NULL,
    [FirmenNr] int NULL,
    [PrjNr] nvarchar(8) NULL,
    [Variante] int NULL,
    [PosSchluessel] nvarchar(32) NULL,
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

CREATE TABLE [Zeitwerte] (
    [Beginn] datetime NULL,
    [Ende] datetime NULL,
    [AppCode] nvarchar(1) NULL,
    [Tätigkeit] nvarchar(150) NULL,
    [PosSchluessel] nvarchar(32) NULL,
    [PrjNr] nvarchar(8) NULL,
    [LohnartNr] nvarchar(4) NULL,
    [FirmenNr] int NULL,
    [MitarbeiterNr] nvarchar(4) NULL,
    [KundenNr] nvarchar(10) NULL,
    [Reparatur] bit NULL,
    [GeprüftAm] datetime NULL,
    [GeprüftVon] nvarchar(100) NULL,
    [Export] bit NULL,
    [Bemerkung] nvarchar(100) NULL,
    [ID_Projekt] int NULL,
    [ID_Zeitwert] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [LastUpdate] datetime NULL
);

CREATE TABLE [Tagesplanung] (
    [Bezeichnung] nvarchar(100) NULL,
    [BL] bit NULL,
    [Datum] datetime NULL,
    [FirmenNr] int NULL,
    [ID_Mitarbeiter] int NULL,
    [ID_Projekt] int NULL,
    [ID_Tagesplanung] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [KFZ_Bezeichnung] nvarchar(40) NULL,
    [KundeNr] nvarchar(10) NULL,
    [MitarbeiterNr] nvarchar(4) NULL,
    [NM] bit NULL,
    [PrjNr] nvarchar(8) NULL,
    [Reparatur] bit NULL,
    [TL] bit NULL,
    [VM] bit NULL
);

CREATE TABLE [Sichten] (
    [AngelegtWann] datetime NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [Firmen] int NULL,
    [Firmenname] nvarchar(50) NULL,
    [BearbeitetWann] datetime NULL,
    [BearbeitetWer] nvarchar(50) NULL,
    [FirmenNr] int NULL,
    [ID_Sicht] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [KundeNr] nvarchar(10) NULL,
    [Lagerd] int NULL,
    [Mitarb] int NULL,
    [Nachka] int NULL,
    [Projek] int NULL,
    [Repara] int NULL,
    [SAdres] int NULL,
    [SArchi] int NULL,
    [SArtik] int NULL,
    [SInter] int NULL,
    [SKunde] int NULL,
    [SLeist] int NULL,
    [SLiefe] int NULL,
    [Statis] int NULL,
    [Waren] int NULL
);

CREATE TABLE [Mitarbeiter] (
    [ID_Mitarbeiter] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [KundeNr] nvarchar(10) NULL,
    [FirmenNr] int NULL,
    [Nummer] nvarchar(4) NULL,
    [Name] nvarchar(50) NULL
);

CREATE TABLE [GeraetMitarbeiter] (
    [KundeNr] nvarchar(10) NULL,
    [FirmenNr] int NULL,
    [GeräteID] nvarchar(50) NULL,
    [MitarbeiterNr] nvarchar(4) NULL
);

CREATE TABLE [Lohnarten] (
    [KundeNr] nvarchar(10) NULL,
    [FirmenNr] int NULL,
    [Nummer] nvarchar(4) NULL,
    [Bezeichnung] nvarchar(50) NULL,
    [Beschreibung] nvarchar(255) NULL,
    [IsDefault] bit NULL,
    [LohnartTyp] int NULL
);

CREATE TABLE [KundeLogo] (
    [Id] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [KundeNr] nvarchar(10) NULL,
    [Logo] varbinary(max) NULL
);

CREATE TABLE [ArtikelLeistungen] (
    [ID_ArtikelLeistung] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [KundeNr] nvarchar(10) NULL,
    [FirmenNr] int NULL,
    [LfdNr] int NULL,
    [Nr] nvarchar(50) NULL,
    [Mengeneinheit] nvarchar(10) NULL,
    [PosArt] nvarchar(1) NULL,
    [Bezeichnung] nvarchar(80) NULL,
    [Gruppe] nvarchar(80) NULL,
    [Kurztext] nvarchar(80) NULL,
    [ErstelltAm] datetime NULL,
    [ErstelltVon] nvarchar(100) NULL
);

-- Uploads of the apps, counted per project before a project's synchronisation is switched off.
CREATE TABLE [Arbeitsnotiz] (
    [ID_Arbeitsnotizen] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ID_Projekt] int NULL,
    [NotizTag] datetime NULL,
    [NotizText] nvarchar(max) NULL,
    [ImportAm] datetime NULL
);

CREATE TABLE [Bilder] (
    [BildID] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ID_Projekt] int NULL,
    [Zusatzinfo] nvarchar(max) NULL,
    [Image] varbinary(max) NULL
);

CREATE TABLE [Dokumente] (
    [ID_Dokument] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ID_Projekt] int NULL,
    [KundeNr] nvarchar(10) NULL,
    [DokuName] nvarchar(255) NULL,
    [Bezeichnung] nvarchar(255) NULL,
    [Aktualisierung] bit NULL
);

CREATE TABLE [Lohnwerte] (
    [ID_Lohnwert] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [ID_Projekt] int NULL
);
