-- Global database "Velvelor" (DataAccess: DB name "Velvelor", tables "Velvelor_<Table>").
-- One CREATE TABLE per table; parts append their tables here.

CREATE TABLE Velvelor_Firma (
    RecordNr int NOT NULL PRIMARY KEY,
    [Firmenname] nvarchar(50) NULL,
    [Firmen] nvarchar(255) NULL,
    [SAdres] nvarchar(255) NULL,
    [SArchi] nvarchar(255) NULL,
    [SInter] nvarchar(255) NULL,
    [SKunde] nvarchar(255) NULL,
    [SLiefe] nvarchar(255) NULL,
    [SArtik] nvarchar(255) NULL,
    [SLeist] nvarchar(255) NULL,
    [Projek] nvarchar(255) NULL,
    [Repara] nvarchar(255) NULL,
    [Nachka] nvarchar(255) NULL,
    [Statis] nvarchar(255) NULL,
    [Lagerd] nvarchar(255) NULL,
    [Mitarb] nvarchar(255) NULL,
    [GeändertWer] nvarchar(50) NULL,
    [GeändertWann] nvarchar(10) NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [AngelegtWann] nvarchar(10) NULL
);

-- 022 (Mitarbeiter, Sichten) and 061 (global settings tables <X…>GLOBAL_Einstellungen)

CREATE TABLE Velvelor_Mitarbeiter (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MitarbeiterGUID] nvarchar(36) NULL,
    [FirmenNr] int NULL,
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
    [NotizenAdresse] nvarchar(255) NULL,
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
    [SBSFirmenNr] nvarchar(5) NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [AngelegtWann] datetime NULL,
    [GeaendertWer] nvarchar(50) NULL,
    [GeaendertWann] datetime NULL,
    [Aktiv] bit NULL,
    [Fuehrerschein] nvarchar(100) NULL,
    [SteuerIdentNr] nvarchar(100) NULL,
    [BildPfad] nvarchar(255) NULL,
    [NotizenPerson] nvarchar(255) NULL,
    [Kontonummer] nvarchar(15) NULL,
    [Bankleitzahl] nvarchar(15) NULL,
    [BankName] nvarchar(50) NULL,
    [IBAN] nvarchar(34) NULL,
    [BIC] nvarchar(11) NULL,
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
    [BildArchivDMSGUID] nvarchar(40) NULL,
    [ArbeitszeitGruppenGuid] nvarchar(36) NULL,
    [AuslastungPlaner] int NULL,
    [OutlookKalender] nvarchar(50) NULL
);

CREATE TABLE XVELVELORGlobal_Sichten (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [FirmenNr] int NULL,
    [Firmenname] nvarchar(50) NULL,
    [Firmen] int NULL,
    [SAdres] int NULL,
    [SArchi] int NULL,
    [SInter] int NULL,
    [SKunde] int NULL,
    [SLiefe] int NULL,
    [SArtik] int NULL,
    [SLeist] int NULL,
    [Projek] int NULL,
    [Repara] int NULL,
    [Nachka] int NULL,
    [Statis] int NULL,
    [Lagerd] int NULL,
    [Mitarb] int NULL,
    [Waren] int NULL,
    [BearbeitetWer] nvarchar(50) NULL,
    [BearbeitetWann] datetime NULL,
    [AngelegtWer] nvarchar(50) NULL,
    [AngelegtWann] datetime NULL,
    [AbgleichCloud] bit NULL
);

CREATE TABLE XPASGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XARCHIVGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XPLANERGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XBZPGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XVELVELORGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XTELEFONIEPLUSGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XOPGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XWINARCHIVDMSGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

CREATE TABLE XAPMGLOBAL_Einstellungen (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Einstellung nvarchar(255) NULL,
    Wert nvarchar(max) NULL,
    UserID nvarchar(100) NULL,
    GeändertWer nvarchar(100) NULL,
    GeändertWann datetime NULL
);

-- 064 (DMS API: Codex customer number; import protocol of the device uploads)

CREATE TABLE Velvelor_Transmit (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Kunde] nvarchar(20) NULL,
    [GUID] nvarchar(40) NULL,
    [WebDatum] int NULL,
    [LfdNr] int NULL
);

CREATE TABLE Velvelor_ImportDokuApp (
    RecordNr int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [PrjNr] nvarchar(20) NULL,
    [PrjSuchbegriff] nvarchar(100) NULL,
    [Reparatur] bit NULL,
    [FileName] nvarchar(500) NULL,
    [ImportDatum] datetime NULL,
    [DokuBezeichnung] nvarchar(500) NULL
);

-- 033 LIC_Check (module licences: the licence record and the devices registered per module; no licence is shipped)

CREATE TABLE Velvelor_LIC (
    RecordNr int NOT NULL PRIMARY KEY,
    LicData nvarchar(max) NULL
);

CREATE TABLE Velvelor_LIC_Reg (
    ModulNr int NOT NULL,
    DeviceName varchar(255) NULL,
    DeviceID varchar(255) NULL,
    RegDatum datetime NULL
);

-- 048/074/077 (AbgleichVelvelor) and 104/060 EvdaVel synchro: synchronisation entries (which projects, positions,
-- uploads are synchronised); the articles/services chosen for the apps below

CREATE TABLE XEVDAVELGlobal_Synchro (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BezugAuf] nvarchar(100) NULL,
    [Bereich] nvarchar(50) NULL,
    [SynchronisiertAm] datetime NULL,
    [SynchronisiertVon] nvarchar(100) NULL,
    [Löschen] bit NULL,
    [FirmenNr] int NULL
);

-- 031 (WinArchivDMSUpdate): the archive categories (own categories: KategorieNr E…)
CREATE TABLE Velvelor_ArchivKategorien (
    [Bezeichnung] nvarchar(50) NULL, [IconPath] nvarchar(255) NULL, [Reihenfolge] int NULL, [Typ] nvarchar(5) NULL,
    [KategorieNr] nvarchar(10) NULL, [Ausblenden] bit NULL, [Dateiordner] nvarchar(255) NULL, [SortierungBarcodeDrucken] int NULL
);

CREATE TABLE XEVDAVELGlobal_ArtikelLeistungen (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [FirmenNr] int NULL,
    [PosArt] nvarchar(1) NULL,
    [Nr] nvarchar(50) NULL,
    [Kurztext] nvarchar(80) NULL,
    [Mengeneinheit] nvarchar(10) NULL,
    [ErstelltAm] datetime NULL,
    [ErstelltVon] nvarchar(100) NULL,
    [Gruppe] nvarchar(80) NULL,
    [LfdNr] int NULL,
    [Bezeichnung] nvarchar(80) NULL
);

-- 071/146 (MailAnhangImport): the fetched mail attachments and their state (Abgerufen, Importiert, Verworfen)
CREATE TABLE Velvelor_ImportMailAnhang (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [MailEntryIDNeu] nvarchar(1000) NOT NULL,
    [AttachmentIndex] int NOT NULL,
    [AttachmentFileName] nvarchar(100) NULL,
    [Subject] nvarchar(300) NULL,
    [Sender] nvarchar(100) NULL,
    [Recipients] ntext NULL,
    [ReceivedTime] datetime NULL,
    [FolderEntryIDNeu] nvarchar(1000) NULL,
    [FolderPath] nvarchar(300) NULL,
    [ImportPfad] nvarchar(300) NULL,
    [Status] nvarchar(100) NULL,
    [GespeichertAm] datetime NULL,
    [GespeichertVon] nvarchar(100) NULL
);

-- 016 (WinTelefoniePlus; also 031): the Velvelor users (Velvelor_Passwd)
CREATE TABLE Velvelor_Passwd (
    [RecordNr] int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Nummer] int NULL, [Passwd] nvarchar(100) NULL, [Name] nvarchar(100) NULL, [Tel] nvarchar(100) NULL,
    [Fax] nvarchar(100) NULL, [Handy] nvarchar(100) NULL, [eMail] nvarchar(100) NULL, [Homepage] nvarchar(100) NULL,
    [Abteilung1] nvarchar(100) NULL, [Abteilung2] nvarchar(100) NULL, [Abteilung3] nvarchar(100) NULL,
    [Kurzzeichen] nvarchar(100) NULL, [FIBUKonto] nvarchar(100) NULL, [SQLUser] nvarchar(100) NULL,
    [SQLPasswd] nvarchar(100) NULL, [BenutzEinf] bit NULL, [AndereBenutzÄndern] bit NULL, [FirmaEinf] bit NULL,
    [FirmaLösch] bit NULL, [KonfigÄndern] bit NULL, [Login] bit NULL, [Lohndaten] bit NULL,
    [ArtLeistÄndern] bit NULL, [AufrufFirmendaten] bit NULL, [AufrufKunden] bit NULL, [AufrufLieferanten] bit NULL,
    [AufrufArchitekten] bit NULL, [AufrufInteressenten] bit NULL, [AufrufAdressen] bit NULL,
    [AufrufArtikel] bit NULL, [AufrufLeistungen] bit NULL, [AufrufLV] bit NULL, [AufrufSVSatz] bit NULL,
    [AufrufStammdaten] bit NULL, [AufrufProjekt] bit NULL, [AufrufReparatur] bit NULL, [AufrufNachkalk] bit NULL,
    [AufrufStatistik] bit NULL, [AufrufLager] bit NULL, [AufrufInventur] bit NULL, [AufrufBestellung] bit NULL,
    [AufrufText] bit NULL, [AufrufPlaner] bit NULL, [AufrufABI] bit NULL, [AufrufOP] bit NULL, [AufrufCAD] bit NULL,
    [AufrufTätigkeiten] bit NULL, [AufrufKonfiguration] bit NULL, [AufrufMitarbeiter] bit NULL,
    [AufrufMitarbeiterEinsehen] bit NULL, [AufrufFormulardesigner] bit NULL, [ZusatzRecht1] bit NULL,
    [ZusatzRecht2] bit NULL, [ZusatzRecht3] bit NULL, [ZusatzRecht4] bit NULL, [ZusatzRecht5] bit NULL,
    [ZusatzRecht6] bit NULL, [ZusatzRecht7] bit NULL, [ZusatzRecht8] bit NULL, [ZusatzRecht9] bit NULL,
    [ZusatzRecht10] bit NULL, [AngelegtWer] nvarchar(100) NULL, [AngelegtWann] datetime NULL,
    [GeändertWer] nvarchar(100) NULL, [GeändertWann] datetime NULL, [Projektgruppe] nvarchar(100) NULL,
    [MareonPN] nvarchar(100) NULL, [TechnischerPlatz] bit NULL, [ArtLeistAusFirmen] bit NULL,
    [AufrufChefInfoSystem] bit NULL, [AufrufGoBD] bit NULL, [AufrufWinArchivDMS] bit NULL,
    [AufrufWinArchivDMSMitarbeiter] bit NULL, [MitarbeiterNr] nvarchar(100) NULL
);
