/*
 * Defines the EF Core context for the Velvelor database, with one DbSet per mapped type. App
 * registers a singleton factory that creates these contexts with SQL Server options. DBService
 * runs stored procedures through Database instead of querying these sets, and some of the entity
 * types here are also its result types.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Models;

namespace WinMailPro.Data.Entities.VelvelorGlobal;

public partial class DBContextVelvelorGlobal : DbContext
{
    /// <summary>
    /// A context created this way gets no options from dependency injection. The factory registered
    /// in App uses the options constructor below instead.
    /// </summary>
    public DBContextVelvelorGlobal()
    {
    }

    /// <summary>
    /// The options carry the SQL Server connection string that App.ConfigureServices builds from
    /// the [Version] INI settings.
    /// </summary>
    public DBContextVelvelorGlobal(DbContextOptions<DBContextVelvelorGlobal> options)
        : base(options)
    {
    }

    /// <summary>
    /// The DbContext base constructor assigns a set to each public DbSet property with a setter, so
    /// none of these is null on a created instance. Being virtual lets a derived class or a mocking
    /// library override them.
    /// </summary>
    public virtual DbSet<BestellsystemIndex> BestellsystemIndex { get; set; }
    public virtual DbSet<BotFiabteilung> BotFiabteilung { get; set; }
    public virtual DbSet<BotFiasp> BotFiasp { get; set; }
    public virtual DbSet<BotFirmabonobot> BotFirmabonobot { get; set; }
    public virtual DbSet<BotLohn> BotLohn { get; set; }
    public virtual DbSet<BotRechnung> BotRechnung { get; set; }
    public virtual DbSet<BotWeiter> BotWeiter { get; set; }
    public virtual DbSet<BotZeitplus> BotZeitplus { get; set; }
    public virtual DbSet<BotZeitsoll> BotZeitsoll { get; set; }
    public virtual DbSet<DoublettenJob> DoublettenJob { get; set; }
    public virtual DbSet<F_Status> F_Status { get; set; }
    public virtual DbSet<F_Steuer> F_Steuer { get; set; }
    public virtual DbSet<Fahrtenlog> Fahrtenlog { get; set; }
    public virtual DbSet<FiBestellgrenzenIndex> FiBestellgrenzenIndex { get; set; }
    public virtual DbSet<FiBotlohn> FiBotlohn { get; set; }
    public virtual DbSet<FiBotzeitplus> FiBotzeitplus { get; set; }
    public virtual DbSet<FiBotzeitsoll> FiBotzeitsoll { get; set; }
    public virtual DbSet<FiKasseGrenzindex> FiKasseGrenzindex { get; set; }
    public virtual DbSet<FiKasseGrenzwerte> FiKasseGrenzwerte { get; set; }
    public virtual DbSet<Firma> Firma { get; set; }
    public virtual DbSet<Firmenbestellgrenzen> Firmenbestellgrenzen { get; set; }
    public virtual DbSet<FirmenknotenRef> FirmenknotenRef { get; set; }
    public virtual DbSet<Firmenzeitplus> Firmenzeitplus { get; set; }
    public virtual DbSet<Firmenzeitsoll> Firmenzeitsoll { get; set; }
    public virtual DbSet<Folderbrowbackup2801> Folderbrowbackup2801 { get; set; }
    public virtual DbSet<Folderbrowbackup280101> Folderbrowbackup280101 { get; set; }
    public virtual DbSet<Folders> Folders { get; set; }
    public virtual DbSet<FoldersSave20240126> FoldersSave20240126 { get; set; }
    public virtual DbSet<FoldersSave240126> FoldersSave240126 { get; set; }
    public virtual DbSet<FolderzuKnoten> FolderzuKnoten { get; set; }
    public virtual DbSet<I_Index> I_Index { get; set; }
    public virtual DbSet<K_AHStopIndex> K_AHStopIndex { get; set; }
    public virtual DbSet<K_Abteilung> K_Abteilung { get; set; }
    public virtual DbSet<K_AckZustand> K_AckZustand { get; set; }
    public virtual DbSet<K_Angebot> K_Angebot { get; set; }
    public virtual DbSet<K_Artist_Gruppe> K_Artist_Gruppe { get; set; }
    public virtual DbSet<K_Artstand> K_Artstand { get; set; }
    public virtual DbSet<K_Ausgang> K_Ausgang { get; set; }
    public virtual DbSet<K_Ausgangrechn> K_Ausgangrechn { get; set; }
    public virtual DbSet<K_Ausserordentlich> K_Ausserordentlich { get; set; }
    public virtual DbSet<K_Ausserordgrund> K_Ausserordgrund { get; set; }
    public virtual DbSet<K_Ausweis> K_Ausweis { get; set; }
    public virtual DbSet<K_Avistat> K_Avistat { get; set; }
    public virtual DbSet<K_Bareinkauf> K_Bareinkauf { get; set; }
    public virtual DbSet<K_Barfirma> K_Barfirma { get; set; }
    public virtual DbSet<K_Benutzer> K_Benutzer { get; set; }
    public virtual DbSet<K_Bestellrhythme> K_Bestellrhythme { get; set; }
    public virtual DbSet<K_Bezug> K_Bezug { get; set; }
    public virtual DbSet<K_BlackListWord> K_BlackListWord { get; set; }
    public virtual DbSet<K_BotLoginFehlerTage> K_BotLoginFehlerTage { get; set; }
    public virtual DbSet<K_BotZulageKosten> K_BotZulageKosten { get; set; }
    public virtual DbSet<K_Bugs> K_Bugs { get; set; }
    public virtual DbSet<K_Bundesland> K_Bundesland { get; set; }
    public virtual DbSet<K_Check_Huf> K_Check_Huf { get; set; }
    public virtual DbSet<K_Check_Kst> K_Check_Kst { get; set; }
    public virtual DbSet<K_Check_Llwp> K_Check_Llwp { get; set; }
    public virtual DbSet<K_Check_Mlhs> K_Check_Mlhs { get; set; }
    public virtual DbSet<K_Check_Segafo> K_Check_Segafo { get; set; }
    public virtual DbSet<K_Check_Tbbfn> K_Check_Tbbfn { get; set; }
    public virtual DbSet<K_Check_Ttsbn> K_Check_Ttsbn { get; set; }
    public virtual DbSet<K_Check_Uavondt> K_Check_Uavondt { get; set; }
    public virtual DbSet<K_Col> K_Col { get; set; }
    public virtual DbSet<K_Colset> K_Colset { get; set; }
    public virtual DbSet<K_Ctlarttext> K_Ctlarttext { get; set; }
    public virtual DbSet<K_Datensperre> K_Datensperre { get; set; }
    public virtual DbSet<K_Dje> K_Dje { get; set; }
    public virtual DbSet<K_Duennblech> K_Duennblech { get; set; }
    public virtual DbSet<K_Dueroteile> K_Dueroteile { get; set; }
    public virtual DbSet<K_Eingang> K_Eingang { get; set; }
    public virtual DbSet<K_EingangWareneingang> K_EingangWareneingang { get; set; }
    public virtual DbSet<K_Eingangpos> K_Eingangpos { get; set; }
    public virtual DbSet<K_Eingangrechn> K_Eingangrechn { get; set; }
    public virtual DbSet<K_Einsprung> K_Einsprung { get; set; }
    public virtual DbSet<K_Einsprungpunkt> K_Einsprungpunkt { get; set; }
    public virtual DbSet<K_Einzugsart> K_Einzugsart { get; set; }
    public virtual DbSet<K_Error> K_Error { get; set; }
    public virtual DbSet<K_Error_Solution> K_Error_Solution { get; set; }
    public virtual DbSet<K_Error_Status> K_Error_Status { get; set; }
    public virtual DbSet<K_Error_Types> K_Error_Types { get; set; }
    public virtual DbSet<K_Esta> K_Esta { get; set; }
    public virtual DbSet<K_Estl> K_Estl { get; set; }
    public virtual DbSet<K_Fahrzeug> K_Fahrzeug { get; set; }
    public virtual DbSet<K_Fbanken> K_Fbanken { get; set; }
    public virtual DbSet<K_FeldGruppe> K_FeldGruppe { get; set; }
    public virtual DbSet<K_Feldname> K_Feldname { get; set; }
    public virtual DbSet<K_Fiart> K_Fiart { get; set; }
    public virtual DbSet<K_Finr> K_Finr { get; set; }
    public virtual DbSet<K_Firmenzugriff> K_Firmenzugriff { get; set; }
    public virtual DbSet<K_Firvorgang> K_Firvorgang { get; set; }
    public virtual DbSet<K_Fithek> K_Fithek { get; set; }
    public virtual DbSet<K_Fkuerzel> K_Fkuerzel { get; set; }
    public virtual DbSet<K_Forms> K_Forms { get; set; }
    public virtual DbSet<K_Geotab> K_Geotab { get; set; }
    public virtual DbSet<K_Geotabpos> K_Geotabpos { get; set; }
    public virtual DbSet<K_Gliste> K_Gliste { get; set; }
    public virtual DbSet<K_Grande> K_Grande { get; set; }
    public virtual DbSet<K_Gundpreis> K_Gundpreis { get; set; }
    public virtual DbSet<K_GundpreisHistory> K_GundpreisHistory { get; set; }
    public virtual DbSet<K_Inrechng> K_Inrechng { get; set; }
    public virtual DbSet<K_Inrechzwis> K_Inrechzwis { get; set; }
    public virtual DbSet<K_Insfehlerstat> K_Insfehlerstat { get; set; }
    public virtual DbSet<K_KNotiz> K_KNotiz { get; set; }
    public virtual DbSet<K_KSyncAftp> K_KSyncAftp { get; set; }
    public virtual DbSet<K_KSyncfunctions> K_KSyncfunctions { get; set; }
    public virtual DbSet<K_KSyncfunktrigger> K_KSyncfunktrigger { get; set; }
    public virtual DbSet<K_KSyncstat> K_KSyncstat { get; set; }
    public virtual DbSet<K_KSyncverz2ftp> K_KSyncverz2ftp { get; set; }
    public virtual DbSet<K_Kart> K_Kart { get; set; }
    public virtual DbSet<K_Kassenzeit> K_Kassenzeit { get; set; }
    public virtual DbSet<K_Kaufreit> K_Kaufreit { get; set; }
    public virtual DbSet<K_Key> K_Key { get; set; }
    public virtual DbSet<K_Klass> K_Klass { get; set; }
    public virtual DbSet<K_Kontendaten> K_Kontendaten { get; set; }
    public virtual DbSet<K_Konto> K_Konto { get; set; }
    public virtual DbSet<K_Krank> K_Krank { get; set; }
    public virtual DbSet<K_Kstart> K_Kstart { get; set; }
    public virtual DbSet<K_Laenge> K_Laenge { get; set; }
    public virtual DbSet<K_Laden> K_Laden { get; set; }
    public virtual DbSet<K_Land> K_Land { get; set; }

    /// <summary>
    /// EF Core adds every type exposed by a DbSet to the model. Building the model throws when such
    /// a type has no key, unless the type is configured as keyless, so a new set must meet that
    /// rule.
    /// </summary>
    public virtual DbSet<K_Last> K_Last { get; set; }
    public virtual DbSet<K_Lieferart> K_Lieferart { get; set; }
    public virtual DbSet<K_Llstatus> K_Llstatus { get; set; }
    public virtual DbSet<K_Lva> K_Lva { get; set; }
    public virtual DbSet<K_Mabo> K_Mabo { get; set; }
    public virtual DbSet<K_Mahn> K_Mahn { get; set; }
    public virtual DbSet<K_Mahntexte> K_Mahntexte { get; set; }
    public virtual DbSet<K_Mahnungq> K_Mahnungq { get; set; }
    public virtual DbSet<K_Merkebot> K_Merkebot { get; set; }
    public virtual DbSet<K_Merkernr> K_Merkernr { get; set; }
    public virtual DbSet<K_Mewst> K_Mewst { get; set; }
    public virtual DbSet<K_Modautostatus> K_Modautostatus { get; set; }
    public virtual DbSet<K_Mon> K_Mon { get; set; }
    public virtual DbSet<K_MonTable> K_MonTable { get; set; }
    public virtual DbSet<K_Mud> K_Mud { get; set; }
    public virtual DbSet<K_MudRemoved> K_MudRemoved { get; set; }
    public virtual DbSet<K_Mussfelder> K_Mussfelder { get; set; }
    public virtual DbSet<K_Noabrufgr> K_Noabrufgr { get; set; }
    public virtual DbSet<K_Notiz> K_Notiz { get; set; }
    public virtual DbSet<K_Polterpl> K_Polterpl { get; set; }
    public virtual DbSet<K_Preisliste> K_Preisliste { get; set; }
    public virtual DbSet<K_Probematstufen> K_Probematstufen { get; set; }
    public virtual DbSet<K_Proddat> K_Proddat { get; set; }
    public virtual DbSet<K_Producer> K_Producer { get; set; }
    public virtual DbSet<K_Profactur> K_Profactur { get; set; }
    public virtual DbSet<K_Profimat> K_Profimat { get; set; }
    public virtual DbSet<K_Progressor> K_Progressor { get; set; }
    public virtual DbSet<K_Programf> K_Programf { get; set; }
    public virtual DbSet<K_Provision> K_Provision { get; set; }
    public virtual DbSet<K_PyTask> K_PyTask { get; set; }
    public virtual DbSet<K_Qualitaet> K_Qualitaet { get; set; }
    public virtual DbSet<K_QualitaetZugriffErlaubt> K_QualitaetZugriffErlaubt { get; set; }
    public virtual DbSet<K_Qualtyp> K_Qualtyp { get; set; }
    public virtual DbSet<K_Radstand> K_Radstand { get; set; }
    public virtual DbSet<K_Reckind> K_Reckind { get; set; }
    public virtual DbSet<K_Risiko> K_Risiko { get; set; }
    public virtual DbSet<K_Rubric> K_Rubric { get; set; }
    public virtual DbSet<K_Rundmuell> K_Rundmuell { get; set; }
    public virtual DbSet<K_Rutsch> K_Rutsch { get; set; }
    public virtual DbSet<K_Sceinarr> K_Sceinarr { get; set; }
    public virtual DbSet<K_Servernr> K_Servernr { get; set; }
    public virtual DbSet<K_Simweek> K_Simweek { get; set; }
    public virtual DbSet<K_Sko> K_Sko { get; set; }
    public virtual DbSet<K_Sortwalzen> K_Sortwalzen { get; set; }
    public virtual DbSet<K_Spedition> K_Spedition { get; set; }
    /// <summary>
    /// K_Sprach is also the row type of DBService.GetAllSprachen.
    /// </summary>
    public virtual DbSet<K_Sprach> K_Sprach { get; set; }
    public virtual DbSet<K_Sprachmap> K_Sprachmap { get; set; }
    public virtual DbSet<K_Staedte> K_Staedte { get; set; }
    public virtual DbSet<K_Student> K_Student { get; set; }
    public virtual DbSet<K_Sys> K_Sys { get; set; }
    public virtual DbSet<K_Tablealt> K_Tablealt { get; set; }
    public virtual DbSet<K_Tablename> K_Tablename { get; set; }
    public virtual DbSet<K_Tod> K_Tod { get; set; }
    public virtual DbSet<K_Tor> K_Tor { get; set; }
    public virtual DbSet<K_Transportdirekt> K_Transportdirekt { get; set; }
    public virtual DbSet<K_Typen> K_Typen { get; set; }
    public virtual DbSet<K_Userhealth> K_Userhealth { get; set; }
    public virtual DbSet<K_Userupdates> K_Userupdates { get; set; }
    public virtual DbSet<K_Userupdevent> K_Userupdevent { get; set; }
    public virtual DbSet<K_Verkreit> K_Verkreit { get; set; }
    public virtual DbSet<K_Verkreitpos> K_Verkreitpos { get; set; }
    public virtual DbSet<K_Zahlungsart> K_Zahlungsart { get; set; }
    public virtual DbSet<K_Zaknr> K_Zaknr { get; set; }
    public virtual DbSet<K_Zcolother> K_Zcolother { get; set; }
    public virtual DbSet<K_Zeb> K_Zeb { get; set; }
    public virtual DbSet<K_Zeitmodell> K_Zeitmodell { get; set; }
    public virtual DbSet<K_Zertstr> K_Zertstr { get; set; }
    public virtual DbSet<K_Ztrans> K_Ztrans { get; set; }
    public virtual DbSet<K_Ztransmail> K_Ztransmail { get; set; }
    public virtual DbSet<Kalkmatzusamm> Kalkmatzusamm { get; set; }
    public virtual DbSet<Kalkulac> Kalkulac { get; set; }
    public virtual DbSet<KorbtourenRef> KorbtourenRef { get; set; }
    public virtual DbSet<LetzteOrders> LetzteOrders { get; set; }
    public virtual DbSet<Mails> Mails { get; set; }
    public virtual DbSet<MapBotMeldung> MapBotMeldung { get; set; }
    public virtual DbSet<MovieDB> MovieDB { get; set; }
    public virtual DbSet<ParkAhu2023> ParkAhu2023 { get; set; }
    public virtual DbSet<ProzessBotAvis> ProzessBotAvis { get; set; }
    public virtual DbSet<ProzessBotAvisArch> ProzessBotAvisArch { get; set; }
    public virtual DbSet<RS250106> RS250106 { get; set; }
    public virtual DbSet<RelaFolderIndirektAktiv> RelaFolderIndirektAktiv { get; set; }
    public virtual DbSet<RelaFolders> RelaFolders { get; set; }
    public virtual DbSet<RelaFoldersSave20240126> RelaFoldersSave20240126 { get; set; }
    public virtual DbSet<RelaFoldersSave240126> RelaFoldersSave240126 { get; set; }
    public virtual DbSet<R_Einkaufskonzept_Aktivitaet> R_Einkaufskonzept_Aktivitaet { get; set; }
    public virtual DbSet<S_Kaufmann> S_Kaufmann { get; set; }
    public virtual DbSet<S_Standfnr> S_Standfnr { get; set; }
    public virtual DbSet<Schiffe> Schiffe { get; set; }
    public virtual DbSet<Segafo> Segafo { get; set; }
    public virtual DbSet<StorePositions> StorePositions { get; set; }
    public virtual DbSet<TableRelaFolders125> TableRelaFolders125 { get; set; }
    public virtual DbSet<TableRelaFolders127> TableRelaFolders127 { get; set; }
    public virtual DbSet<Temp_RelaFolders25> Temp_RelaFolders25 { get; set; }
    public virtual DbSet<Tips> Tips { get; set; }
    public virtual DbSet<Trans> Trans { get; set; }
    public virtual DbSet<UpdateTableInfo> UpdateTableInfo { get; set; }

  
    /// <summary>
    /// B_BestellNr, BestellungenAuto and K_Konfstr are also the row types of DBService queries.
    /// SqlQuery maps result columns to properties by name, so renaming a property here affects both
    /// the table mapping and those stored procedure results.
    /// </summary>
    public virtual DbSet<B_BestellNr> B_BestellNr { get; set; }

    public virtual DbSet<Besdetail> Besdetail { get; set; }

    public virtual DbSet<BestellungenAuto> BestellungenAuto { get; set; }

    public virtual DbSet<Bestellungsautopos> Bestellungsautopos { get; set; }

    public virtual DbSet<K_Konfstr> K_Konfstr { get; set; }
}
