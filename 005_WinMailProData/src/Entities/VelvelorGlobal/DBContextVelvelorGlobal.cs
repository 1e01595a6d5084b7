/*
 * Maps the Velvelor_Firma class onto the keyless table Velvelor_Firma through EF Core, exposing it
 * as one set and setting its unique indexes and column lengths in OnModelCreating. The provider
 * and connection come only through the options passed to the constructor, so they are chosen
 * wherever the context or its factory is registered.
 */
using Microsoft.EntityFrameworkCore;

namespace WinMailPro.Data.Entities.VelvelorGlobal;

public class DBContextVelvelorGlobal : DbContext
{
    public DBContextVelvelorGlobal(DbContextOptions<DBContextVelvelorGlobal> options)
        : base(options)
    {
    }

    public virtual DbSet<Velvelor_Firma> Velvelor_Firmas { get; set; }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        modelBuilder.Entity<Velvelor_Firma>(entity =>
        {
            // HasNoKey lets rows be queried, but the change tracker cannot track them, so
            // SaveChanges cannot update or delete them.
            entity.HasNoKey().ToTable("Velvelor_Firma");

            // These unique indexes belong to the schema EF Core creates, so that database rejects
            // a duplicate firm name or record number.
            entity.HasIndex(e => e.Firmenname, "Firmenname").IsUnique();
            entity.HasIndex(e => e.RecordNr, "RecordNr").IsUnique();

            // The two Wann columns are capped at 10 characters, the two Wer columns and Firmenname
            // at 50, and every other text column at 255.
            entity.Property(e => e.AngelegtWann).HasMaxLength(10);
            entity.Property(e => e.AngelegtWer).HasMaxLength(50);
            entity.Property(e => e.Firmen).HasMaxLength(255);
            entity.Property(e => e.Firmenname).HasMaxLength(50);
            entity.Property(e => e.GeändertWann).HasMaxLength(10);
            entity.Property(e => e.GeändertWer).HasMaxLength(50);
            entity.Property(e => e.Lagerd).HasMaxLength(255);
            entity.Property(e => e.Mitarb).HasMaxLength(255);
            entity.Property(e => e.Nachka).HasMaxLength(255);
            entity.Property(e => e.Projek).HasMaxLength(255);
            entity.Property(e => e.Repara).HasMaxLength(255);
            entity.Property(e => e.SAdres).HasMaxLength(255);
            entity.Property(e => e.SArchi).HasMaxLength(255);
            entity.Property(e => e.SArtik).HasMaxLength(255);
            entity.Property(e => e.SInter).HasMaxLength(255);
            entity.Property(e => e.SKunde).HasMaxLength(255);
            entity.Property(e => e.SLeist).HasMaxLength(255);
            entity.Property(e => e.SLiefe).HasMaxLength(255);
            entity.Property(e => e.Statis).HasMaxLength(255);
        });
    }
}
