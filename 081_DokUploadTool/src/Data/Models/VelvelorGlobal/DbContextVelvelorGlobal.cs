/*
 * EF Core context for the staff table Velvelor_Mitarbeiter. It registers
 * BlankTriggerAddingConvention and maps the keyless staff entity with its triggers, indexes and
 * column limits. Queries go through the Velvelor_Mitarbeiters set. Because the entity is keyless,
 * rows come back untracked, and SaveChanges has nothing to write for them.
 */
using DokUploadTool.Data.Helpers;
using Microsoft.EntityFrameworkCore;

namespace DokUploadTool.Data.Models.VelvelorGlobal;

/// <summary>
/// Context for the shared staff database. Rows of Velvelor_Mitarbeiter have no key, so EF Core cannot
/// track, update or delete them.
/// </summary>
public class DbContextVelvelorGlobal : DbContext
{
    protected override void ConfigureConventions(ModelConfigurationBuilder configurationBuilder)
    {
        // The convention is added here so it sees the triggers declared in OnModelCreating and
        // adds no generic "_Trigger" to this table.
        configurationBuilder.Conventions.Add(_ => new BlankTriggerAddingConvention());
    }

    /// <summary>
    /// Options come from the caller, for example the context factory that MitarbeiterRepository
    /// uses.
    /// </summary>
    public DbContextVelvelorGlobal(DbContextOptions<DbContextVelvelorGlobal> options)
        : base(options)
    {
    }

    /// <summary>
    /// Read by MitarbeiterRepository, which filters it by FirmenNr and DatumAustritt.
    /// </summary>
    public virtual DbSet<Velvelor_Mitarbeiter> Velvelor_Mitarbeiters { get; set; }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        modelBuilder.Entity<Velvelor_Mitarbeiter>(entity =>
        {
            // Without a key, EF Core cannot identify rows, so every row read from this set is
            // returned untracked.
            entity.HasNoKey()
                .ToTable("Velvelor_Mitarbeiter", tb =>
                {
                    // These three names give the table declared triggers, so
                    // BlankTriggerAddingConvention finds a mapped trigger and adds no
                    // "Velvelor_Mitarbeiter_Trigger".
                    tb.HasTrigger("Velvelor_Mitarbeiter_delete_trigger");
                    tb.HasTrigger("Velvelor_Mitarbeiter_insert_trigger");
                    tb.HasTrigger("Velvelor_Mitarbeiter_update_trigger");
                });

            // A unique index on RecordNr; the shared column is the only reason rows can be told
            // apart at all, since the entity has no key.
            entity.HasIndex(e => e.RecordNr, "RecordNr").IsUnique();

            // A second unique index on the same column, kept as a separate index because it has a
            // different name.
            entity.HasIndex(e => e.RecordNr, "RecordNrCopy").IsUnique();

            // Length limits mirror the column sizes; a GUID held as text with hyphens needs
            // exactly the 36 characters allowed below.
            entity.Property(e => e.AdressAnrede).HasMaxLength(25);
            // DateTime properties here are mapped to the datetime column type rather than the
            // provider default.
            entity.Property(e => e.AngelegtWann).HasColumnType("datetime");
            entity.Property(e => e.AngelegtWer).HasMaxLength(50);
            entity.Property(e => e.ArbeitszeitGruppenGuid).HasMaxLength(36);
            entity.Property(e => e.BIC).HasMaxLength(11);
            entity.Property(e => e.BRZBetrieb).HasMaxLength(6);
            entity.Property(e => e.BankName).HasMaxLength(50);
            entity.Property(e => e.Bankleitzahl).HasMaxLength(15);
            entity.Property(e => e.BerufErlernt).HasMaxLength(100);
            entity.Property(e => e.BildArchivDMSGUID).HasMaxLength(40);
            entity.Property(e => e.BildPfad).HasMaxLength(255);
            entity.Property(e => e.BriefAnsprech).HasMaxLength(50);
            entity.Property(e => e.CardID).HasMaxLength(12);
            entity.Property(e => e.DatumAustritt).HasColumnType("datetime");
            entity.Property(e => e.DatumEintritt).HasColumnType("datetime");
            entity.Property(e => e.Familienstand).HasMaxLength(50);
            entity.Property(e => e.Fuehrerschein).HasMaxLength(100);
            entity.Property(e => e.GeaendertWann).HasColumnType("datetime");
            entity.Property(e => e.GeaendertWer).HasMaxLength(50);
            entity.Property(e => e.Geburtsort).HasMaxLength(100);
            entity.Property(e => e.Geburtstag).HasColumnType("datetime");
            entity.Property(e => e.IBAN).HasMaxLength(34);
            entity.Property(e => e.Kontonummer).HasMaxLength(15);
            entity.Property(e => e.Krankenkasse).HasMaxLength(100);
            entity.Property(e => e.LeistNr).HasMaxLength(20);
            entity.Property(e => e.LohnartZeitAppAbweichend).HasMaxLength(4);
            entity.Property(e => e.MitarbeiterGUID).HasMaxLength(36);
            entity.Property(e => e.Mobil1).HasMaxLength(20);
            entity.Property(e => e.Mobil2).HasMaxLength(20);
            entity.Property(e => e.NKZ).HasMaxLength(3);
            entity.Property(e => e.Name1).HasMaxLength(40);
            entity.Property(e => e.Name2).HasMaxLength(40);
            entity.Property(e => e.Name3).HasMaxLength(40);
            entity.Property(e => e.Name4).HasMaxLength(40);
            entity.Property(e => e.Nationalitaet).HasMaxLength(50);
            entity.Property(e => e.Nummer).HasMaxLength(4);
            entity.Property(e => e.Ort).HasMaxLength(40);
            entity.Property(e => e.OutlookKalender).HasMaxLength(50);
            entity.Property(e => e.PLZ1).HasMaxLength(5);
            entity.Property(e => e.PLZ2).HasMaxLength(5);
            entity.Property(e => e.Personalnummer).HasMaxLength(10);
            entity.Property(e => e.Postfach).HasMaxLength(10);
            // RecordNr is marked as filled by the database on insert, so its value is never set
            // from the entity.
            entity.Property(e => e.RecordNr).ValueGeneratedOnAdd();
            entity.Property(e => e.RentenVersNr).HasMaxLength(50);
            entity.Property(e => e.SBSFirmenNr).HasMaxLength(5);
            entity.Property(e => e.ScanndyID).HasMaxLength(4);
            entity.Property(e => e.SteuerIdentNr).HasMaxLength(100);
            entity.Property(e => e.Steuerklasse).HasMaxLength(10);
            entity.Property(e => e.Strasse).HasMaxLength(40);
            entity.Property(e => e.Telefax).HasMaxLength(20);
            entity.Property(e => e.Telefon1).HasMaxLength(20);
            entity.Property(e => e.Telefon2).HasMaxLength(20);
            entity.Property(e => e.TomTomID).HasMaxLength(4);
            entity.Property(e => e.VWL).HasMaxLength(150);
            entity.Property(e => e.eMail1).HasMaxLength(100);
            entity.Property(e => e.eMail2).HasMaxLength(100);
        });
    }
}
