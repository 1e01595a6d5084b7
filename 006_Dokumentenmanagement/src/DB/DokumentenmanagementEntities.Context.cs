/*
 * Entity Framework context with one DbSet per table; each set's name is also its table name. Each
 * DbSet returns a fresh query over its table. Entries that have been added but not yet saved
 * appear in a set only through its Local view or through FindEntity and FindEntities. The
 * constructor, the model mapping, the SaveChanges error text and those lookup helpers are defined
 * in the partial class in DokumentenmanagementEntities.Partial.cs.
 */
namespace Dokumentenmanagement.DB {
    using System.Data.Entity;
    using System.Data.Entity.Infrastructure;
    
    public partial class DokumentenmanagementEntities : DbContext {
        public virtual DbSet<DokumentContent> DokumentContent { get; set; }
        public virtual DbSet<Hauptkategorien> Hauptkategorien { get; set; }
        public virtual DbSet<Unterkategorien> Unterkategorien { get; set; }
        public virtual DbSet<DokumentAenderungen> DokumentAenderungen { get; set; }
        public virtual DbSet<Dokumente> Dokumente { get; set; }
        public virtual DbSet<Geraete> Geraete { get; set; }
        public virtual DbSet<GeraeteDokumente> GeraeteDokumente { get; set; }
        public virtual DbSet<Adressgruppen> Adressgruppen { get; set; }
        public virtual DbSet<AdressgruppenHauptkategorien> AdressgruppenHauptkategorien { get; set; }
        public virtual DbSet<DokumentCheckout> DokumentCheckout { get; set; }
        public virtual DbSet<Verzeichnisse> Verzeichnisse { get; set; }
        public virtual DbSet<VerzeichnisseDokumente> VerzeichnisseDokumente { get; set; }
        public virtual DbSet<DokumentDownloadBuffer> DokumentDownloadBuffer { get; set; }
        public virtual DbSet<DokumentUploadBuffer> DokumentUploadBuffer { get; set; }
        public virtual DbSet<MitarbeiterDokumente> MitarbeiterDokumente { get; set; }
        public virtual DbSet<ThumbUploadBuffer> ThumbUploadBuffer { get; set; }
    }
}
