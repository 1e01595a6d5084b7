/*
 * Declares the entity sets and the EF Core mapping for five tables: their keys, table names, text
 * length limits, datetime column types and database defaults. The constructors decide how the
 * context is configured. With options, the caller's provider is used. Without them, OnConfiguring
 * in the other part uses ConnectionString. OnModelCreating configures each entity in turn and then
 * calls OnModelCreatingPartial, so any further configuration in another part runs last and can
 * override these settings.
 */
using Microsoft.EntityFrameworkCore;
using AbgleichVelvelor.Data.Extensions;
using Microsoft.Extensions.Configuration;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class DBContextVelvelor : DbContext
    {
        /// <summary>
        /// Leaves both options and ConnectionString unset, so ConnectionString must be assigned
        /// before the context is first used.
        /// </summary>
        public DBContextVelvelor()
        {
        }

        /// <summary>
        /// Supplied options mark the builder as configured, so the UseSqlServer call in
        /// OnConfiguring does not run.
        /// </summary>
        public DBContextVelvelor(DbContextOptions<DBContextVelvelor> options) : base(options)
        {
        }

        /// <summary>
        /// Only these five entity classes are part of this model. The DMS classes have no set here.
        /// </summary>
        public virtual DbSet<SchemaVersion> SchemaVersions { get; set; }
        public virtual DbSet<Velvelor_Mitarbeiter> Velvelor_Mitarbeiters { get; set; }
        public virtual DbSet<XEVDAVELGlobal_ArtikelLeistungen> XEVDAVELGlobal_ArtikelLeistungens { get; set; }
        public virtual DbSet<XEVDAVELGlobal_Synchro> XEVDAVELGlobal_Synchros { get; set; }
        public virtual DbSet<XVELVELORGlobal_Sichten> XVELVELORGlobal_Sichtens { get; set; }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            modelBuilder.Entity<SchemaVersion>(entity =>
            {
                // This is the only key with an explicit constraint name. The other four entities
                // use EF Core's default key names.
                entity.HasKey(e => e.Id)
                    .HasName("PK_SchemaVersions_Id");

                // Maps to SQL Server datetime instead of the default datetime2. Values therefore
                // must fall on or after 1753-01-01 and are rounded to about 3 ms.
                entity.Property(e => e.Applied).HasColumnType("datetime");

                // Without a max length, a string maps to nvarchar(max). Here ScriptName is limited
                // to 255 characters.
                entity.Property(e => e.ScriptName).HasMaxLength(255);
            });

            modelBuilder.Entity<Velvelor_Mitarbeiter>(entity =>
            {
                // The key is not named Id, so it must be declared. A single int key is treated by
                // convention as store-generated on insert.
                entity.HasKey(e => e.RecordNr);

                // Without this call, the table name would follow the set name,
                // Velvelor_Mitarbeiters.
                entity.ToTable("Velvelor_Mitarbeiter");

                entity.Property(e => e.AdressAnrede).HasMaxLength(25);

                entity.Property(e => e.AngelegtWann).HasColumnType("datetime");

                entity.Property(e => e.AngelegtWer).HasMaxLength(50);

                entity.Property(e => e.BriefAnsprech).HasMaxLength(50);

                entity.Property(e => e.DatumAustritt).HasColumnType("datetime");

                entity.Property(e => e.DatumEintritt).HasColumnType("datetime");

                entity.Property(e => e.GeaendertWann).HasColumnType("datetime");

                entity.Property(e => e.GeaendertWer).HasMaxLength(50);

                entity.Property(e => e.Geburtstag).HasColumnType("datetime");

                // 36 characters fit a GUID in its hyphenated text form, which is 8+4+4+4+12 digits
                // plus 4 hyphens.
                entity.Property(e => e.MitarbeiterGUID).HasMaxLength(36);

                entity.Property(e => e.Mobil1).HasMaxLength(20);

                entity.Property(e => e.Mobil2).HasMaxLength(20);

                // NKZ is limited to 3 characters, Nummer below to 4 and PLZ1 and PLZ2 to 5. These
                // are the tightest limits in this entity.
                entity.Property(e => e.NKZ).HasMaxLength(3);

                entity.Property(e => e.Name1).HasMaxLength(40);

                entity.Property(e => e.Name2).HasMaxLength(40);

                entity.Property(e => e.Name3).HasMaxLength(40);

                entity.Property(e => e.Name4).HasMaxLength(40);

                entity.Property(e => e.Nummer).HasMaxLength(4);

                entity.Property(e => e.Ort).HasMaxLength(40);

                entity.Property(e => e.PLZ1).HasMaxLength(5);

                entity.Property(e => e.PLZ2).HasMaxLength(5);

                entity.Property(e => e.Personalnummer).HasMaxLength(10);

                entity.Property(e => e.Postfach).HasMaxLength(10);

                entity.Property(e => e.Strasse).HasMaxLength(40);

                entity.Property(e => e.Telefax).HasMaxLength(20);

                entity.Property(e => e.Telefon1).HasMaxLength(20);

                entity.Property(e => e.Telefon2).HasMaxLength(20);

                entity.Property(e => e.eMail1).HasMaxLength(100);

                // NotizenAdresse is not configured at all, so it stays nvarchar(max).
                entity.Property(e => e.eMail2).HasMaxLength(100);
            });

            modelBuilder.Entity<XEVDAVELGlobal_ArtikelLeistungen>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                // The table names here and for the other entities are set explicitly for the same
                // reason as above.
                entity.ToTable("XEVDAVELGlobal_ArtikelLeistungen");

                entity.Property(e => e.Bezeichnung).HasMaxLength(80);

                entity.Property(e => e.ErstelltAm).HasColumnType("datetime");

                entity.Property(e => e.ErstelltVon).HasMaxLength(100);

                entity.Property(e => e.Gruppe).HasMaxLength(80);

                entity.Property(e => e.Kurztext).HasMaxLength(80);

                entity.Property(e => e.Mengeneinheit).HasMaxLength(10);

                entity.Property(e => e.Nr).HasMaxLength(50);

                // PosArt holds at most one character.
                entity.Property(e => e.PosArt).HasMaxLength(1);
            });

            modelBuilder.Entity<XEVDAVELGlobal_Synchro>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("XEVDAVELGlobal_Synchro");

                entity.Property(e => e.Bereich).HasMaxLength(100);

                entity.Property(e => e.BezugAuf).HasMaxLength(100);

                // Because Löschen is nullable, an insert with null omits the column and the
                // database stores false. An explicit true or false is sent as is.
                entity.Property(e => e.Löschen).HasDefaultValue(false);

                entity.Property(e => e.SynchronisiertAm).HasColumnType("datetime");

                entity.Property(e => e.SynchronisiertVon).HasMaxLength(100);
            });

            modelBuilder.Entity<XVELVELORGlobal_Sichten>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("XVELVELORGlobal_Sichten");

                // Same default behaviour as Löschen: a null on insert becomes false in the
                // database.
                entity.Property(e => e.AbgleichCloud).HasDefaultValue(false);

                entity.Property(e => e.AngelegtWann).HasColumnType("datetime");

                entity.Property(e => e.AngelegtWer).HasMaxLength(50);

                entity.Property(e => e.BearbeitetWann).HasColumnType("datetime");

                entity.Property(e => e.BearbeitetWer).HasMaxLength(50);

                entity.Property(e => e.Firmenname).HasMaxLength(50);
            });

            // Runs after all the entity settings above, so an implementation in another part can
            // override them.
            OnModelCreatingPartial(modelBuilder);
        }

        /// <summary>
        /// If no part implements this method, the compiler removes both the declaration and the
        /// call.
        /// </summary>
        partial void OnModelCreatingPartial(ModelBuilder modelBuilder);
    }
}
