/*
 * Defines the EF Core context for one entity, ProjekVormaske, exposed as a DbSet and mapped in
 * OnModelCreating to the table Projek_Vormaske. The mapping marks the entity keyless, declares
 * unique indexes on PrjNr and RecordNr, lets the database generate RecordNr, and sets SQL Server
 * column types, maximum lengths and column names that differ from the property names. The partial
 * declaration joins this class with the save overrides, which call AutoTruncateStringToMaxLength
 * on the same context before every save, so that call runs against the model built here.
 */
using Microsoft.EntityFrameworkCore;

namespace MailAnhangImport.Data;

public partial class VelvelorFirmaDbContext : DbContext
{
    /// <summary>
    /// Query root for the table; because the entity has no key, results read through it are not
    /// tracked by the change tracker.
    /// </summary>
    public DbSet<ProjekVormaske> ProjekVormaskes { get; set; }

    /// <summary>
    /// Provider, connection and options come entirely from the caller; the generic options type
    /// lets dependency injection hand this context options built for it and not for another
    /// DbContext.
    /// </summary>
    public VelvelorFirmaDbContext(DbContextOptions<VelvelorFirmaDbContext> options)
        : base(options) { }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        modelBuilder.Entity<ProjekVormaske>(entity =>
        {
            // A keyless entity type can be queried but EF Core never tracks its instances, so
            // inserts, updates and deletes of ProjekVormaske cannot go through SaveChanges.
            entity.HasNoKey();

            // Turning off the OUTPUT clause makes the SQL Server provider read generated values
            // back by other SQL; tables with triggers need this, since SQL Server rejects OUTPUT
            // without INTO on them.
            entity.ToTable(
                "Projek_Vormaske",
                tb => tb.UseSqlOutputClause(false)
            );

            // Unique indexes are schema metadata for migrations or EnsureCreated; EF Core does not
            // check duplicates in memory, the database rejects them.
            entity.HasIndex(e => e.PrjNr).IsUnique();

            entity.HasIndex(e => e.RecordNr).IsUnique();

            // The legacy datetime type stores years from 1753 on with roughly 3 ms precision, so a
            // time of 12:00:00.001 is stored as 12:00:00.000 and earlier years fail.
            entity.Property(e => e.AbnahmeAm).HasColumnType("datetime");

            // ntext is SQL Server's unbounded Unicode text type; these ntext properties carry no
            // HasMaxLength, so the model gives them no length limit.
            entity.Property(e => e.AngebotAdresse).HasColumnType("ntext");

            entity.Property(e => e.AngebotGueltigDatum).HasColumnType("datetime");

            entity.Property(e => e.Angebotsabgabe).HasColumnType("datetime");

            entity.Property(e => e.AnschreibenAngebot).HasColumnType("ntext");

            entity.Property(e => e.AnschreibenAuftragsbest).HasColumnType("ntext");

            entity.Property(e => e.AnschreibenDeckblattAngebot).HasColumnType("ntext");

            entity.Property(e => e.AnschreibenDeckblattAuftragsbest).HasColumnType("ntext");

            entity.Property(e => e.AnschreibenDeckblattRechnung).HasColumnType("ntext");

            entity.Property(e => e.AnschreibenRechnung).HasColumnType("ntext");

            entity.Property(e => e.ArchAdresse).HasColumnType("ntext");

            entity.Property(e => e.AufbestAdresse).HasColumnType("ntext");

            entity.Property(e => e.Auftragseingang).HasColumnType("datetime");

            entity.Property(e => e.AusführungGeplantBis).HasColumnType("datetime");

            entity.Property(e => e.AusführungGeplantVon).HasColumnType("datetime");

            entity.Property(e => e.AusführungIstBis).HasColumnType("datetime");

            entity.Property(e => e.AusführungIstVon).HasColumnType("datetime");

            entity.Property(e => e.AuszuführendeArbeiten).HasColumnType("ntext");

            // HasColumnName covers names that differ from the property only in casing, e.g.
            // property Badresse maps to column BAdresse; SQL generated by EF Core uses the given
            // name.
            entity.Property(e => e.Badresse).HasColumnType("ntext").HasColumnName("BAdresse");

            entity.Property(e => e.Bemerkung).HasColumnType("ntext");

            // Without an explicit column type, a string with HasMaxLength(100) becomes
            // nvarchar(100) on SQL Server, and 100 is the limit stored in the model metadata.
            entity.Property(e => e.Bestellzeichen).HasMaxLength(100);

            entity.Property(e => e.Bnr).HasMaxLength(50).HasColumnName("BNr");

            entity.Property(e => e.Dbversion).HasMaxLength(10).HasColumnName("DBVersion");

            entity.Property(e => e.DruckNotizAngebot).HasColumnType("ntext");

            entity.Property(e => e.DruckNotizAuftragsbest).HasColumnType("ntext");

            entity.Property(e => e.DruckNotizRechnung).HasColumnType("ntext");

            entity.Property(e => e.Erledigt).HasMaxLength(50);

            entity.Property(e => e.Gaebimpofile).HasMaxLength(50).HasColumnName("GAEBIMPOFile");

            entity.Property(e => e.Gebäudebezeichnung).HasMaxLength(40);

            entity.Property(e => e.GewaehrleistungBez).HasMaxLength(100);

            entity.Property(e => e.GewaehrleistungDatum).HasColumnType("datetime");

            entity.Property(e => e.GewerkErhöhen).HasMaxLength(50);

            entity.Property(e => e.GewerkStart).HasMaxLength(50);

            entity.Property(e => e.GutschriftNr).HasMaxLength(8);

            entity.Property(e => e.Hanrede).HasMaxLength(25).HasColumnName("HAnrede");

            entity.Property(e => e.Hfax).HasMaxLength(50).HasColumnName("HFax");

            entity.Property(e => e.Hmobil).HasMaxLength(50).HasColumnName("HMobil");

            entity.Property(e => e.Hname1).HasMaxLength(50).HasColumnName("HName1");

            entity.Property(e => e.Hname2).HasMaxLength(50).HasColumnName("HName2");

            entity.Property(e => e.Hname3).HasMaxLength(50).HasColumnName("HName3");

            entity.Property(e => e.Hname4).HasMaxLength(50).HasColumnName("HName4");

            entity.Property(e => e.Hnkz).HasMaxLength(3).HasColumnName("HNKZ");

            entity.Property(e => e.Hnr).HasMaxLength(10).HasColumnName("HNr");

            entity.Property(e => e.Hort).HasMaxLength(50).HasColumnName("HOrt");

            // The limit counts characters: a five-character value such as 12345 fits, a sixth
            // character exceeds the column.
            entity.Property(e => e.Hplz).HasMaxLength(5).HasColumnName("HPLZ");

            entity.Property(e => e.Hstadtteil).HasMaxLength(40).HasColumnName("HStadtteil");

            entity.Property(e => e.Hstraße).HasMaxLength(50).HasColumnName("HStraße");

            entity.Property(e => e.Htelefon).HasMaxLength(50).HasColumnName("HTelefon");

            entity.Property(e => e.Htelefon2).HasMaxLength(50).HasColumnName("HTelefon2");

            entity.Property(e => e.Kontierungsobjekt).HasMaxLength(50);

            entity.Property(e => e.KurztextWv).HasMaxLength(255).HasColumnName("KurztextWV");

            entity.Property(e => e.Lbed).HasMaxLength(255).HasColumnName("LBed");

            entity.Property(e => e.LieferDatum).HasColumnType("datetime");

            entity.Property(e => e.Lieferung).HasMaxLength(100);

            // Only the column name is set; the column type follows from the property's CLR type by
            // convention, as for Mwst and the Zbed properties.
            entity.Property(e => e.LohnMatgruppenausLv).HasColumnName("LohnMatgruppenausLV");

            entity.Property(e => e.LosErhöhen).HasMaxLength(50);

            entity.Property(e => e.LosStart).HasMaxLength(50);

            entity.Property(e => e.MareonChangeDate).HasColumnType("datetime");

            entity.Property(e => e.MareonEp).HasMaxLength(20).HasColumnName("MareonEP");

            entity.Property(e => e.MareonInvoiceNr).HasMaxLength(20);

            entity.Property(e => e.MareonJobErp).HasMaxLength(20).HasColumnName("MareonJobERP");

            entity.Property(e => e.MareonPn).HasMaxLength(20).HasColumnName("MareonPN");

            entity.Property(e => e.MareonSubUnr).HasMaxLength(20).HasColumnName("MareonSubUNR");

            entity.Property(e => e.MareonUnr).HasMaxLength(20).HasColumnName("MareonUNR");

            entity.Property(e => e.Material).HasColumnType("ntext");

            entity.Property(e => e.Mwst).HasColumnName("MWSt");

            entity.Property(e => e.PosErhöhen).HasMaxLength(50);

            entity.Property(e => e.PosStart).HasMaxLength(50);

            entity.Property(e => e.PrjBdatum).HasColumnType("datetime").HasColumnName("PrjBDatum");

            entity.Property(e => e.PrjBezeichnung).HasMaxLength(255);

            entity.Property(e => e.PrjBname).HasMaxLength(50).HasColumnName("PrjBName");

            entity.Property(e => e.PrjEdatum).HasColumnType("datetime").HasColumnName("PrjEDatum");

            entity.Property(e => e.PrjEname).HasMaxLength(50).HasColumnName("PrjEName");

            // PrjNr, RechnungsNr and GutschriftNr share an eight-character limit, and PrjNr also
            // carries the unique index declared above.
            entity.Property(e => e.PrjNr).HasMaxLength(8);

            entity.Property(e => e.PrjSuchbegriff).HasMaxLength(50);

            entity.Property(e => e.Projektart).HasMaxLength(255);

            entity.Property(e => e.Projektgruppe).HasMaxLength(100);

            entity.Property(e => e.RechnungsAdresse).HasColumnType("ntext");

            entity.Property(e => e.RechnungsDatum).HasColumnType("datetime");

            entity.Property(e => e.RechnungsNr).HasMaxLength(8);

            // Marks RecordNr as assigned by the database when a row is inserted, so EF Core does
            // not expect the value from the application; the unique index above keeps it distinct.
            entity.Property(e => e.RecordNr).ValueGeneratedOnAdd();

            entity.Property(e => e.Sachbearbeiter).HasMaxLength(50);

            entity.Property(e => e.SapangebotsNr).HasMaxLength(15).HasColumnName("SAPAngebotsNr");

            entity.Property(e => e.SchlußtextAngebot).HasColumnType("ntext");

            entity.Property(e => e.SchlußtextAuftragsbest).HasColumnType("ntext");

            entity.Property(e => e.SchlußtextRechnung).HasColumnType("ntext");

            entity.Property(e => e.Status).HasMaxLength(50);

            // This column name contains a space; EF Core quotes identifiers in SQL Server with
            // brackets, so the name works as written.
            entity.Property(e => e.TechnischerLeiter).HasMaxLength(100).HasColumnName("Technischer Leiter");

            entity.Property(e => e.TitelErhöhen).HasMaxLength(50);

            entity.Property(e => e.TitelStart).HasMaxLength(50);

            entity.Property(e => e.Wiedervorlage).HasColumnType("datetime");

            entity.Property(e => e.ZbedFrist).HasColumnName("ZBedFrist");

            entity.Property(e => e.ZbedSkonto).HasColumnName("ZBedSkonto");

            entity.Property(e => e.ZbedSkontoZeit).HasColumnName("ZBedSkontoZeit");

            entity.Property(e => e.ZbedText).HasMaxLength(255).HasColumnName("ZBedText");

            entity.Property(e => e.Zeit).HasColumnType("ntext");

            entity.Property(e => e.Zuschlagsfrist).HasColumnType("datetime");
        });

        base.OnModelCreating(modelBuilder);
    }
}
