#pragma warning disable CS8618

using Microsoft.EntityFrameworkCore;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant
{
    public partial class DBContextVelvelorMandant : DbContext
    {
        /// <summary>
        /// With no options passed, OnConfiguring finds the builder unconfigured and calls
        /// UseSqlServer with ConnectionString, which this constructor leaves unset.
        /// </summary>
        public DBContextVelvelorMandant()
        {
        }

        /// <summary>
        /// If these options already name a provider, IsConfigured is true and OnConfiguring skips
        /// its own setup, so ConnectionString is not used.
        /// </summary>
        public DBContextVelvelorMandant(DbContextOptions<DBContextVelvelorMandant> options)
            : base(options)
        {
        }

        /// <summary>
        /// The null! initializers only satisfy nullable analysis; the DbContext base constructor
        /// assigns each DbSet property when the context is created.
        /// </summary>
        public virtual DbSet<Nachka_Lohnarten> Nachka_Lohnartens { get; set; } = null!;
        public virtual DbSet<Nachka_ZeitwertDownload> Nachka_ZeitwertDownloads { get; set; } = null!;
        public virtual DbSet<Plan_Arbeitsnotiz> Plan_Arbeitsnotizs { get; set; } = null!;
        public virtual DbSet<Plan_Fahrzeuge_Maschinen> Plan_Fahrzeuge_Maschinens { get; set; } = null!;
        public virtual DbSet<Plan_Projektdaten> Plan_Projektdatens { get; set; } = null!;
        public virtual DbSet<Plan_Zusatz_Info> Plan_Zusatz_Infos { get; set; } = null!;
        public virtual DbSet<Projek_Position2> Projek_Position2s { get; set; } = null!;
        public virtual DbSet<Projek_Vormaske> Projek_Vormaskes { get; set; } = null!;
        public virtual DbSet<Repara_Vormaske> Repara_Vormaskes { get; set; } = null!;
        public virtual DbSet<SchemaVersion> SchemaVersions { get; set; } = null!;
        public virtual DbSet<XEVDAVEL_ArbeitszeitKonfig> XEVDAVEL_ArbeitszeitKonfigs { get; set; } = null!;

        /// <summary>
        /// Runs once when EF Core first builds the model for this context type; per-instance state
        /// such as ConnectionString has no effect on what is configured here.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            modelBuilder.Entity<Nachka_Lohnarten>(entity =>
            {
                // Change tracking identifies rows by RecordNr, so attaching two instances with the
                // same RecordNr to one context throws.
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Nachka_Lohnarten");

                // HasMaxLength records the column length in the model, for example nvarchar(3) for
                // BRZLohnart when the schema is generated from it; EF Core does not itself reject
                // a longer string at save time.
                entity.Property(e => e.BRZLohnart).HasMaxLength(3);

                entity.Property(e => e.BRZSymbol).HasMaxLength(3);

                // For a bool with a default of false, EF Core treats false as unset and leaves the
                // column out of the INSERT, so the database default applies; true is always
                // written explicitly, and the stored result is the same either way.
                entity.Property(e => e.BRZSymbolBezahlt).HasDefaultValue(false);

                entity.Property(e => e.BRZSymbolMitStunden).HasDefaultValue(false);

                entity.Property(e => e.BeschreibungZeitApp).HasMaxLength(40);

                entity.Property(e => e.Bezeichnung).HasMaxLength(40);

                entity.Property(e => e.DatevAusfallschluessel).HasMaxLength(10);

                entity.Property(e => e.DatevLohnart).HasMaxLength(4);

                entity.Property(e => e.ExportLohn).HasDefaultValue(false);

                entity.Property(e => e.IsDefault).HasDefaultValue(false);

                entity.Property(e => e.Nummer).HasMaxLength(4);

                entity.Property(e => e.StundenNichtRechnen).HasDefaultValue(false);
            });

            modelBuilder.Entity<Nachka_ZeitwertDownload>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Nachka_ZeitwertDownload");

                // datetime replaces EF Core's default datetime2 mapping; datetime has a narrower
                // range and rounds to steps of about 3 ms, so 10:15:30.001 is stored as
                // 10:15:30.000.
                entity.Property(e => e.Beginn).HasColumnType("datetime");

                entity.Property(e => e.Bemerkung).HasMaxLength(100);

                entity.Property(e => e.DownloadAm).HasColumnType("datetime");

                entity.Property(e => e.DownloadVon).HasMaxLength(100);

                entity.Property(e => e.Ende).HasColumnType("datetime");

                entity.Property(e => e.ErstelltAm).HasColumnType("datetime");

                entity.Property(e => e.ErstelltVon).HasMaxLength(100);

                entity.Property(e => e.GeprüftAm).HasColumnType("datetime");

                entity.Property(e => e.GeprüftVon).HasMaxLength(100);

                entity.Property(e => e.Import).HasDefaultValue(false);

                entity.Property(e => e.ImportiertAm).HasColumnType("datetime");

                entity.Property(e => e.ImportiertVon).HasMaxLength(100);

                entity.Property(e => e.LohnartNr).HasMaxLength(4);

                entity.Property(e => e.MitarbeiterNr).HasMaxLength(4);

                // PosSchluessel is 32 characters, the same length as Schluessel in
                // Projek_Position2, so a key taken from one fits the other.
                entity.Property(e => e.PosSchluessel).HasMaxLength(32);

                // PrjNr is 8 characters in every entity that has it, which matches RepNr in
                // Repara_Vormaske.
                entity.Property(e => e.PrjNr).HasMaxLength(8);

                entity.Property(e => e.Quelle).HasMaxLength(100);

                entity.Property(e => e.Reparatur).HasDefaultValue(false);

                entity.Property(e => e.Tätigkeit).HasMaxLength(150);
            });

            modelBuilder.Entity<Plan_Arbeitsnotiz>(entity =>
            {
                // The explicit key name keeps the model matching a constraint called
                // PK_Arbeitsnotiz; without it EF Core would expect PK_Plan_Arbeitsnotiz, the name
                // derived from the table.
                entity.HasKey(e => e.RecordNr)
                    .HasName("PK_Arbeitsnotiz");

                entity.ToTable("Plan_Arbeitsnotiz");

                entity.Property(e => e.ErstelltAm).HasColumnType("datetime");

                entity.Property(e => e.ErstelltDurch).HasMaxLength(200);

                entity.Property(e => e.GeaendertAm).HasColumnType("datetime");

                entity.Property(e => e.GeaendertDurch).HasMaxLength(200);

                entity.Property(e => e.NotizTag).HasColumnType("datetime");

                entity.Property(e => e.PrjNr).HasMaxLength(8);
            });

            modelBuilder.Entity<Plan_Fahrzeuge_Maschinen>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Plan_Fahrzeuge_Maschinen");

                entity.Property(e => e.Anschaffungsdatum).HasColumnType("datetime");

                entity.Property(e => e.Bezeichnung).HasMaxLength(40);

                entity.Property(e => e.BezugsQuelle).HasMaxLength(50);

                entity.Property(e => e.BildPfad).HasMaxLength(255);

                entity.Property(e => e.Erinnerung).HasColumnType("datetime");

                entity.Property(e => e.FahrerNummer).HasMaxLength(4);

                entity.Property(e => e.GarantieEnde).HasColumnType("datetime");

                entity.Property(e => e.SerienNr).HasMaxLength(80);

                entity.Property(e => e.TomTomID).HasMaxLength(4);

                entity.Property(e => e.Zubehör).HasMaxLength(100);
            });

            modelBuilder.Entity<Plan_Projektdaten>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Plan_Projektdaten");

                entity.Property(e => e.BZPGUID).HasMaxLength(50);

                entity.Property(e => e.Bezeichnung).HasMaxLength(100);

                entity.Property(e => e.Datum).HasColumnType("datetime");

                entity.Property(e => e.GUID).HasMaxLength(50);

                entity.Property(e => e.Nummer).HasMaxLength(10);

                entity.Property(e => e.PlanerEdit).HasColumnType("datetime");

                entity.Property(e => e.PrjNr).HasMaxLength(8);

                // Typ holds at most one character.
                entity.Property(e => e.Typ).HasMaxLength(1);
            });

            modelBuilder.Entity<Plan_Zusatz_Info>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Plan_Zusatz_Info");

                entity.Property(e => e.Datum).HasColumnType("datetime");

                entity.Property(e => e.PrjNr).HasMaxLength(8);

                entity.Property(e => e.ZusatzInfoboard).HasMaxLength(100);
            });

            modelBuilder.Entity<Projek_Position2>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Projek_Position2");

                entity.Property(e => e.BearbeitetAm).HasColumnType("datetime");

                entity.Property(e => e.BearbeitetVon).HasMaxLength(100);

                entity.Property(e => e.Bezeichnung).HasMaxLength(80);

                entity.Property(e => e.ErstelltAm).HasColumnType("datetime");

                entity.Property(e => e.ErstelltVon).HasMaxLength(100);

                entity.Property(e => e.Mengeneinheit).HasMaxLength(10);

                entity.Property(e => e.Nr).HasMaxLength(50);

                // PosArt holds at most one character.
                entity.Property(e => e.PosArt).HasMaxLength(1);

                entity.Property(e => e.PosNr).HasMaxLength(50);

                entity.Property(e => e.PrjNr).HasMaxLength(8);

                entity.Property(e => e.Schluessel).HasMaxLength(32);
            });

            modelBuilder.Entity<Projek_Vormaske>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Projek_Vormaske");

                entity.Property(e => e.BNr).HasMaxLength(50);

                entity.Property(e => e.HAnrede).HasMaxLength(25);

                entity.Property(e => e.HFax).HasMaxLength(50);

                entity.Property(e => e.HMobil).HasMaxLength(50);

                entity.Property(e => e.HNKZ).HasMaxLength(3);

                entity.Property(e => e.HName1).HasMaxLength(50);

                entity.Property(e => e.HName2).HasMaxLength(50);

                entity.Property(e => e.HName3).HasMaxLength(50);

                entity.Property(e => e.HName4).HasMaxLength(50);

                entity.Property(e => e.HNr).HasMaxLength(10);

                entity.Property(e => e.HOrt).HasMaxLength(50);

                entity.Property(e => e.HPLZ).HasMaxLength(5);

                entity.Property(e => e.HStraße).HasMaxLength(50);

                entity.Property(e => e.HTelefon).HasMaxLength(50);

                entity.Property(e => e.HTelefon2).HasMaxLength(50);

                entity.Property(e => e.PrjBDatum).HasColumnType("datetime");

                entity.Property(e => e.PrjBName).HasMaxLength(50);

                entity.Property(e => e.PrjBezeichnung).HasMaxLength(255);

                entity.Property(e => e.PrjEDatum).HasColumnType("datetime");

                entity.Property(e => e.PrjEName).HasMaxLength(50);

                entity.Property(e => e.PrjNr).HasMaxLength(8);

                entity.Property(e => e.PrjSuchbegriff).HasMaxLength(50);

                entity.Property(e => e.Status).HasMaxLength(50);
            });

            // Configured like Projek_Vormaske with Rep-prefixed date, name, number and search
            // columns, but without the HMobil and HTelefon2 columns.
            modelBuilder.Entity<Repara_Vormaske>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("Repara_Vormaske");

                entity.Property(e => e.BNr).HasMaxLength(50);

                entity.Property(e => e.HAnrede).HasMaxLength(25);

                entity.Property(e => e.HFax).HasMaxLength(50);

                entity.Property(e => e.HName1).HasMaxLength(50);

                entity.Property(e => e.HName2).HasMaxLength(50);

                entity.Property(e => e.HName3).HasMaxLength(50);

                entity.Property(e => e.HName4).HasMaxLength(50);

                entity.Property(e => e.HNr).HasMaxLength(10);

                entity.Property(e => e.HOrt).HasMaxLength(50);

                entity.Property(e => e.HPLZ).HasMaxLength(5);

                entity.Property(e => e.HStraße).HasMaxLength(50);

                entity.Property(e => e.HTelefon).HasMaxLength(50);

                entity.Property(e => e.RepBDatum).HasColumnType("datetime");

                entity.Property(e => e.RepBName).HasMaxLength(50);

                entity.Property(e => e.RepEDatum).HasColumnType("datetime");

                entity.Property(e => e.RepEName).HasMaxLength(50);

                entity.Property(e => e.RepNr).HasMaxLength(8);

                entity.Property(e => e.RepSuchbegriff).HasMaxLength(50);

                entity.Property(e => e.Status).HasMaxLength(50);
            });

            // With no ToTable call, the table name comes from the DbSet property, SchemaVersions,
            // and the key is Id rather than RecordNr as in the other entities.
            modelBuilder.Entity<SchemaVersion>(entity =>
            {
                entity.HasKey(e => e.Id)
                    .HasName("PK_SchemaVersions_Id");

                entity.Property(e => e.Applied).HasColumnType("datetime");

                entity.Property(e => e.ScriptName).HasMaxLength(255);
            });

            modelBuilder.Entity<XEVDAVEL_ArbeitszeitKonfig>(entity =>
            {
                entity.HasKey(e => e.RecordNr);

                entity.ToTable("XEVDAVEL_ArbeitszeitKonfig");

                // AdresseGPS holds at most one character, and each of Pause_1 to Pause_4 at most
                // five.
                entity.Property(e => e.AdresseGPS).HasMaxLength(1);

                entity.Property(e => e.Pause_1).HasMaxLength(5);

                entity.Property(e => e.Pause_2).HasMaxLength(5);

                entity.Property(e => e.Pause_3).HasMaxLength(5);

                entity.Property(e => e.Pause_4).HasMaxLength(5);

                // At 4 characters this matches Nummer in Nachka_Lohnarten and LohnartNr in
                // Nachka_ZeitwertDownload.
                entity.Property(e => e.UeberstundenLohnartNr).HasMaxLength(4);
            });
        }
    }
}
