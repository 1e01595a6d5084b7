/*
 * Maps MailAnhang records to the Velvelor_ImportMailAnhang table through EF Core and sends every
 * save through AutoTruncateStringToMaxLength. The model configuration fixes the key, column types
 * and string lengths; each of the four SaveChanges overloads calls the helper first and then hands
 * over to the base save, so sync and async paths behave alike.
 */
using Codex.Data.EfCore;
using MailAnhangImport.Core.Models;
using Microsoft.EntityFrameworkCore;

namespace MailAnhangImport.Data;

public class VelvelorGlobalDbContext : DbContext
{
    public VelvelorGlobalDbContext(DbContextOptions<VelvelorGlobalDbContext> options) : base(options)
    {
    }

    public DbSet<MailAnhang> MailAnhaenge { get; set; }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        modelBuilder.Entity<MailAnhang>(entity =>
        {
            // Without an OUTPUT clause EF Core reads generated values back another way, which SQL
            // Server requires when the table has triggers.
            entity.ToTable("Velvelor_ImportMailAnhang", tb => tb.UseSqlOutputClause(false));

            entity.HasKey(e => e.RecordNr);

            // The database assigns RecordNr on insert, and EF Core reads it back after saving.
            entity.Property(e => e.RecordNr).ValueGeneratedOnAdd();
            entity.Property(e => e.AttachmentFileName).HasMaxLength(100);
            entity.Property(e => e.FolderEntryIDNeu).HasMaxLength(1000);
            entity.Property(e => e.FolderPath).HasMaxLength(300);
            // SQL Server datetime rounds to .000, .003 or .007 seconds.
            entity.Property(e => e.GespeichertAm).HasColumnType("datetime");
            entity.Property(e => e.GespeichertVon).HasMaxLength(100);
            entity.Property(e => e.ImportPfad).HasMaxLength(300);
            entity.Property(e => e.MailEntryIDNeu).IsRequired().HasMaxLength(1000);
            entity.Property(e => e.ReceivedTime).HasColumnType("datetime");
            // ntext has no length limit, so Recipients is the one string property here without
            // HasMaxLength.
            entity.Property(e => e.Recipients).HasColumnType("ntext");
            entity.Property(e => e.Sender).HasMaxLength(100);
            entity.Property(e => e.Status).HasMaxLength(100);
            entity.Property(e => e.Subject).HasMaxLength(300);

        });

        base.OnModelCreating(modelBuilder);
    }

    #region Speicherung unterstützen
    public override int SaveChanges()
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChanges();
    }

    public override Task<int> SaveChangesAsync(CancellationToken cancellationToken = default)
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChangesAsync(cancellationToken);
    }

    public override int SaveChanges(bool acceptAllChangesOnSuccess)
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChanges(acceptAllChangesOnSuccess);
    }

    public override Task<int> SaveChangesAsync(bool acceptAllChangesOnSuccess, CancellationToken cancellationToken = default)
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChangesAsync(acceptAllChangesOnSuccess, cancellationToken);
    }
    #endregion Speicherung unterstützen
}
