-- Database "Dokumentenmanagement" of the document management system (WinArchivDMS).
-- One table per DbSet of DokumentenmanagementEntities (006), columns as its entity classes; key ID (identity).

CREATE TABLE Dokumente (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    Filename nvarchar(260) NULL,
    Schlagworte nvarchar(1000) NULL,
    FilenameMitPfad nvarchar(1000) NULL,
    Bezeichnung nvarchar(500) NULL,
    ErstelltDurch nvarchar(100) NULL,
    InDBGespeichert bit NOT NULL DEFAULT 0,
    Volltext nvarchar(max) NULL,
    ErstelltAm datetime NULL,
    BearbStatus nvarchar(100) NULL,
    DatenQuelle nvarchar(100) NULL,
    OCRTextErkannt bit NULL
);

CREATE TABLE DokumentContent (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    Content varbinary(max) NULL
);

CREATE TABLE DokumentAenderungen (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    GeaendertDurch nvarchar(100) NULL,
    GeaendertAm datetime NULL
);

CREATE TABLE DokumentCheckout (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    AusgechecktDurch nvarchar(100) NULL,
    AusgechecktAm datetime NULL,
    Computer nvarchar(100) NULL,
    Programm nvarchar(100) NULL
);

CREATE TABLE Hauptkategorien (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    HauptkategorieGUID nvarchar(50) NOT NULL,
    Bezeichnung nvarchar(200) NULL,
    CodexID nvarchar(50) NULL,
    NurTextErlaubt bit NOT NULL DEFAULT 0,
    DruckenErlaubt bit NOT NULL DEFAULT 0,
    Icon varbinary(max) NULL,
    KonfigErlaubt bit NOT NULL DEFAULT 0,
    IstIntern bit NOT NULL DEFAULT 0,
    IstVorlage bit NOT NULL DEFAULT 0
);

CREATE TABLE Unterkategorien (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    Bezeichnung nvarchar(200) NULL,
    HauptkategorieGUID nvarchar(50) NULL,
    UnterkategorieGUID nvarchar(50) NOT NULL,
    CodexID nvarchar(50) NULL,
    Icon varbinary(max) NULL,
    Reihenfolge int NULL,
    IstIntern bit NOT NULL DEFAULT 0,
    IstVorlage bit NOT NULL DEFAULT 0
);

CREATE TABLE Adressgruppen (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AdressgruppeGUID nvarchar(50) NOT NULL,
    Bezeichnung nvarchar(200) NULL,
    BezeichnungPlural nvarchar(200) NULL,
    CodexID nvarchar(50) NULL,
    AuftraegeAnzeigen bit NOT NULL DEFAULT 0,
    VorlagenAnzeigen bit NOT NULL DEFAULT 0
);

CREATE TABLE AdressgruppenHauptkategorien (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    AdressgruppeGUID nvarchar(50) NOT NULL,
    HauptkategorieGUID nvarchar(50) NOT NULL,
    Reihenfolge int NULL
);

CREATE TABLE Verzeichnisse (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    VerzeichnisGUID nvarchar(50) NOT NULL,
    FirmenNr int NOT NULL,
    AdresseKey nvarchar(50) NULL,
    AuftragKey nvarchar(50) NULL,
    HauptkategorieGUID nvarchar(50) NULL,
    UnterkategorieGUID nvarchar(50) NULL,
    ElternVerzeichnisGUID nvarchar(50) NULL,
    OrdnerBezeichnung nvarchar(200) NULL
);

CREATE TABLE VerzeichnisseDokumente (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    VerzeichnisGUID nvarchar(50) NOT NULL
);

CREATE TABLE Geraete (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    GeraetGUID nvarchar(50) NOT NULL,
    Bezeichnung nvarchar(200) NULL,
    CodexID nvarchar(50) NULL
);

CREATE TABLE GeraeteDokumente (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    GeraetGUID nvarchar(50) NOT NULL,
    DokumentGUID nvarchar(50) NOT NULL,
    FileItem nvarchar(max) NULL
);

CREATE TABLE MitarbeiterDokumente (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    MitarbeiterGUID nvarchar(50) NULL
);

CREATE TABLE DokumentDownloadBuffer (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    Content varbinary(max) NULL
);

CREATE TABLE DokumentUploadBuffer (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    Content varbinary(max) NULL
);

CREATE TABLE ThumbUploadBuffer (
    ID bigint IDENTITY(1,1) NOT NULL PRIMARY KEY,
    DokumentGUID nvarchar(50) NOT NULL,
    Content varbinary(max) NULL
);
