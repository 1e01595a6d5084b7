/*
 * Entity Framework Core context for a document-management SQL Server database: address groups,
 * main and sub categories, directories, documents, their link tables, a document change log,
 * upload and download buffers, a schema version table and one read-only view. OnModelCreating pins
 * table names, primary key constraint names, indexes (several unique on GUID columns), string
 * lengths and datetime column types. FindEntity and FindEntities search the database and the
 * entities added but not yet saved, skipping tracked rows marked deleted. Every SaveChanges
 * overload first calls AutoTruncateStringToMaxLength from the Extensions namespace and then the
 * base save.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using AbgleichVelvelor.Data.Extensions;
using Microsoft.EntityFrameworkCore;

namespace AbgleichVelvelor.Data.ModelDMS;

public class DBContextDMS : DbContext
{
    /// <summary>
    /// ConnectionString stays null with this constructor and is only read in OnConfiguring, so it
    /// has to be assigned before the context first builds its options.
    /// </summary>
    public DBContextDMS()
    {
    }

    /// <summary>
    /// When these options already name a provider, IsConfigured is true and OnConfiguring leaves
    /// them untouched, so ConnectionString is not used.
    /// </summary>
    public DBContextDMS(DbContextOptions<DBContextDMS> options)
        : base(options)
    {
    }

    public virtual DbSet<Adressgruppen> Adressgruppens { get; set; }

    public virtual DbSet<AdressgruppenHauptkategorien> AdressgruppenHauptkategoriens { get; set; }

    public virtual DbSet<DokumentAenderungen> DokumentAenderungens { get; set; }

    public virtual DbSet<DokumentDownloadBuffer> DokumentDownloadBuffers { get; set; }

    public virtual DbSet<DokumentUploadBuffer> DokumentUploadBuffers { get; set; }

    public virtual DbSet<Dokumente> Dokumentes { get; set; }

    public virtual DbSet<Hauptkategorien> Hauptkategoriens { get; set; }

    public virtual DbSet<MitarbeiterDokumente> MitarbeiterDokumentes { get; set; }

    public virtual DbSet<SchemaVersion> SchemaVersions { get; set; }

    public virtual DbSet<Unterkategorien> Unterkategoriens { get; set; }

    public virtual DbSet<Verzeichnisse> Verzeichnisses { get; set; }

    public virtual DbSet<VerzeichnisseDokumente> VerzeichnisseDokumentes { get; set; }

    public virtual DbSet<vw_VerzeichnisseDokumente> vw_VerzeichnisseDokumentes { get; set; }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        modelBuilder.Entity<Adressgruppen>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.Adressgruppen");

            entity.ToTable("Adressgruppen");

            // Unique, so saving a second Adressgruppen row with the same GUID fails; looking it up
            // with FindEntity first also finds one that is only added in the change tracker.
            entity.HasIndex(e => e.AdressgruppeGUID, "AdressgruppeGUID").IsUnique();

            // 36 is the length of a GUID in its hyphenated text form, e.g. 8-4-4-4-12 hex digits
            // plus four hyphens.
            entity.Property(e => e.AdressgruppeGUID).HasMaxLength(36);
            entity.Property(e => e.Bezeichnung).HasMaxLength(100);
            entity.Property(e => e.BezeichnungPlural).HasMaxLength(100);
            entity.Property(e => e.CodexID).HasMaxLength(100);
        });

        modelBuilder.Entity<AdressgruppenHauptkategorien>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.AdressgruppenHauptkategorien");

            entity.ToTable("AdressgruppenHauptkategorien");

            // Not unique, because this table links groups to main categories and a GUID may appear
            // in many rows on either side.
            entity.HasIndex(e => e.AdressgruppeGUID, "AdressgruppeGUID");

            entity.HasIndex(e => e.HauptkategorieGUID, "HauptkategorieGUID");

            entity.Property(e => e.AdressgruppeGUID).HasMaxLength(36);
            entity.Property(e => e.HauptkategorieGUID).HasMaxLength(36);
        });

        modelBuilder.Entity<DokumentAenderungen>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.DokumentAenderungen");

            entity.ToTable("DokumentAenderungen");

            entity.HasIndex(e => e.DokumentGUID, "DokumentGUID");

            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
            // SQL Server datetime stores less precision than .NET DateTime, so saved times are
            // rounded and may not compare equal to the value in memory.
            entity.Property(e => e.GeaendertAm).HasColumnType("datetime");
            entity.Property(e => e.GeaendertDurch).HasMaxLength(200);
        });

        modelBuilder.Entity<DokumentDownloadBuffer>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.DokumentDownloadBuffer");

            entity.ToTable("DokumentDownloadBuffer");

            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
        });

        modelBuilder.Entity<DokumentUploadBuffer>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.DokumentUploadBuffer");

            entity.ToTable("DokumentUploadBuffer");

            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
        });

        modelBuilder.Entity<Dokumente>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.Dokumente");

            entity.ToTable("Dokumente");

            // Unique per document GUID, while DokumentAenderungen, VerzeichnisseDokumente and
            // MitarbeiterDokumente hold GUIDs that may repeat.
            entity.HasIndex(e => e.DokumentGUID, "DokumentGUID").IsUnique();

            entity.Property(e => e.BearbStatus).HasMaxLength(200);
            entity.Property(e => e.Bezeichnung).HasMaxLength(200);
            entity.Property(e => e.DatenQuelle).HasMaxLength(200);
            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
            entity.Property(e => e.ErstelltAm).HasColumnType("datetime");
            entity.Property(e => e.ErstelltDurch).HasMaxLength(200);
            entity.Property(e => e.Filename).HasMaxLength(200);
            entity.Property(e => e.Schlagworte).HasMaxLength(300);
        });

        modelBuilder.Entity<Hauptkategorien>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.Hauptkategorien");

            entity.ToTable("Hauptkategorien");

            entity.HasIndex(e => e.HauptkategorieGUID, "HauptkategorieGUID").IsUnique();

            entity.Property(e => e.CodexID).HasMaxLength(200);
            entity.Property(e => e.HauptkategorieGUID).HasMaxLength(36);
        });

        // No HasKey here, so the key comes from EF Core's naming convention on the entity class.
        modelBuilder.Entity<MitarbeiterDokumente>(entity =>
        {
            entity.ToTable("MitarbeiterDokumente");

            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
            entity.Property(e => e.MitarbeiterGUID).HasMaxLength(36);
        });

        // No ToTable call, so EF Core takes the table name from the DbSet property,
        // SchemaVersions.
        modelBuilder.Entity<SchemaVersion>(entity =>
        {
            entity.HasKey(e => e.Id).HasName("PK_SchemaVersions_Id");

            entity.Property(e => e.Applied).HasColumnType("datetime");
            entity.Property(e => e.ScriptName).HasMaxLength(255);
        });

        modelBuilder.Entity<Unterkategorien>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_dbo.Unterkategorien");

            entity.ToTable("Unterkategorien");

            entity.HasIndex(e => e.HauptkategorieGUID, "HauptkategorieGUID");

            // A sub category GUID is unique, while its HauptkategorieGUID is indexed without
            // uniqueness so many sub categories can share one main category.
            entity.HasIndex(e => e.UnterkategorieGUID, "UnterkategorieGUID").IsUnique();

            entity.Property(e => e.CodexID).HasMaxLength(200);
            entity.Property(e => e.HauptkategorieGUID).HasMaxLength(36);
            entity.Property(e => e.UnterkategorieGUID).HasMaxLength(36);
        });

        modelBuilder.Entity<Verzeichnisse>(entity =>
        {
            entity.HasKey(e => e.ID).HasName("PK_Verzeichnis");

            entity.ToTable("Verzeichnisse");

            // Directories point to their parent by GUID string; this index serves lookups of all
            // children of one parent.
            entity.HasIndex(e => e.ElternVerzeichnisGUID, "ElternVerzeichnisGUID");

            entity.HasIndex(e => e.HauptkategorieGUID, "HauptkategorieGUID");

            entity.HasIndex(e => e.UnterkategorieGUID, "UnterkategorieGUID");

            entity.HasIndex(e => e.VerzeichnisGUID, "VerzeichnisGUID").IsUnique();

            // These key lengths are repeated in the view mapping below and must stay equal to the
            // table columns.
            entity.Property(e => e.AdresseKey).HasMaxLength(8);
            entity.Property(e => e.AuftragKey).HasMaxLength(9);
            entity.Property(e => e.ElternVerzeichnisGUID).HasMaxLength(36);
            entity.Property(e => e.HauptkategorieGUID).HasMaxLength(36);
            entity.Property(e => e.UnterkategorieGUID).HasMaxLength(36);
            entity.Property(e => e.VerzeichnisGUID).HasMaxLength(36);
        });

        modelBuilder.Entity<VerzeichnisseDokumente>(entity =>
        {
            entity.ToTable("VerzeichnisseDokumente");

            entity.HasIndex(e => e.DokumentGUID, "DokumentGUID");

            entity.HasIndex(e => e.VerzeichnisGUID, "VerzeichnisGUID");

            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
            entity.Property(e => e.VerzeichnisGUID).HasMaxLength(36);
        });

        modelBuilder.Entity<vw_VerzeichnisseDokumente>(entity =>
        {
            // Keyless, so rows of the view are never tracked and can only be queried, never
            // inserted or updated through SaveChanges.
            entity
                .HasNoKey()
                .ToView("vw_VerzeichnisseDokumente");

            entity.Property(e => e.AdresseKey).HasMaxLength(8);
            entity.Property(e => e.AuftragKey).HasMaxLength(9);
            entity.Property(e => e.BearbStatus).HasMaxLength(200);
            entity.Property(e => e.Bezeichnung).HasMaxLength(200);
            entity.Property(e => e.DatenQuelle).HasMaxLength(200);
            entity.Property(e => e.DokumentGUID).HasMaxLength(36);
            entity.Property(e => e.ElternVerzeichnisGUID).HasMaxLength(36);
            entity.Property(e => e.ErstelltAm).HasColumnType("datetime");
            entity.Property(e => e.ErstelltDurch).HasMaxLength(200);
            entity.Property(e => e.Filename).HasMaxLength(200);
            entity.Property(e => e.HauptkategorieCodexID).HasMaxLength(200);
            entity.Property(e => e.HauptkategorieGUID).HasMaxLength(36);
            entity.Property(e => e.Schlagworte).HasMaxLength(300);
            entity.Property(e => e.UnterkategorieCodexID).HasMaxLength(200);
            entity.Property(e => e.UnterkategorieGUID).HasMaxLength(36);
            entity.Property(e => e.VerzeichnisGUID).HasMaxLength(36);
        });
    }

    public DBContextDMS(string connection)
    {
        this.ConnectionString = connection;
    }

    public string ConnectionString { get; set; }

    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        // Skips setup when options were supplied through the options constructor.
        if (!optionsBuilder.IsConfigured)
        {
            // NetTopologySuite lets SQL Server spatial columns map to geometry types.
            optionsBuilder.UseSqlServer(ConnectionString, x => x.UseNetTopologySuite());
        }
    }

    /// <summary>
    /// Returns one match, first from the database and, if none is found there, from entities in
    /// state Added. The expression is translated to SQL for the database and compiled to a delegate
    /// for the in-memory entities. If the database row is tracked as Deleted, the search falls back
    /// to FindEntities. Example: row A with GUID x is deleted and entity B with GUID x is added, so
    /// the database gives A, A is Deleted, and FindEntities returns only B.
    /// </summary>
    public T FindEntity<T>(System.Linq.Expressions.Expression<Func<T, bool>> searchCondition) where T : class
    {
        // The condition is checked against database values, so a tracked entity changed in memory
        // but not saved is matched on its old values.
        T entity = this.Set<T>().FirstOrDefault(searchCondition); //schaut in der DB ob das vorhanden ist

        if (entity == null) //wenn DB nichts liefert -> ist eventuell im lokalen Change-Tracker vorhanden? (dann hätte man unique Key problem bei "Add")
        {
            entity = ChangeTracker.Entries<T>().Where(c => c.State == EntityState.Added)
                .Select(c => c.Entity).FirstOrDefault(searchCondition.Compile());
        }
        else
        {
            //gelöschte Einträge herausfiltern
            if (Entry(entity).State == EntityState.Deleted)
                entity = FindEntities(searchCondition).FirstOrDefault();
        }

        return entity;
    }

    public List<T> FindEntities<T>(System.Linq.Expressions.Expression<Func<T, bool>> searchCondition) where T : class
    {
        // The first ToList runs the SQL query; the Deleted filter can only be applied afterwards,
        // in memory, because the state lives in the change tracker.
        List<T> dbList = this.Set<T>().Where(searchCondition).ToList().Where(c => Entry(c).State != EntityState.Deleted).ToList();

        // Added entities are not in the database yet, so they cannot repeat a row from dbList.
        var localList = ChangeTracker.Entries<T>().Where(c => c.State == EntityState.Added)
                .Select(c => c.Entity).Where(searchCondition.Compile()).ToList();

        // The result lists database matches first and then added ones; with no matches in either
        // source the list is empty.
        dbList.AddRange(localList);

        return dbList;
    }

    /// <summary>
    /// All four save overloads call AutoTruncateStringToMaxLength on this context before handing
    /// over to the base implementation, so direct and async saves go through the same step.
    /// </summary>
    public override int SaveChanges()
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChanges();
    }

    public override Task<int> SaveChangesAsync(CancellationToken cancellationToken = default(CancellationToken))
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChangesAsync(cancellationToken);
    }

    public override int SaveChanges(bool acceptAllChangesOnSuccess)
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChanges(acceptAllChangesOnSuccess);
    }

    public override Task<int> SaveChangesAsync(bool acceptAllChangesOnSuccess, CancellationToken cancellationToken = default(CancellationToken))
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChangesAsync(acceptAllChangesOnSuccess, cancellationToken);
    }
}
