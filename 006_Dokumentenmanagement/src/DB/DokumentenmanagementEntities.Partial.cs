namespace Dokumentenmanagement.DB {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Data.Entity;
    using System.Data.Entity.Infrastructure;
    using System.Data.Entity.Validation;
    using System.Linq;
    using System.Linq.Expressions;
    using Dokumentenmanagement.Utils;

    // Partial class for DbContext
    /// <summary>
    /// Registers the SQL Server provider in code (the programs that load this DLL have no entityFramework config section).
    /// </summary>
    public class DokumentenmanagementDbConfiguration : DbConfiguration {
        public DokumentenmanagementDbConfiguration() {
            SetProviderServices(System.Data.Entity.SqlServer.SqlProviderServices.ProviderInvariantName, System.Data.Entity.SqlServer.SqlProviderServices.Instance);
        }
    }

    [DbConfigurationType(typeof(DokumentenmanagementDbConfiguration))]
    public partial class DokumentenmanagementEntities {
        /// <summary>
        /// Any entity validation failure is rethrown with every individual error message appended,
        /// because the default exception message does not list them.
        /// </summary>
        public override int SaveChanges() {
            try {
                return base.SaveChanges();
            } catch (DbEntityValidationException e) {
                var errors = e.EntityValidationErrors.SelectMany(x => x.ValidationErrors).Select(x => x.ErrorMessage);
                var fullErrorMessage = string.Join("; ", errors);
                // The original validation results are passed on, so callers can still inspect each
                // failing entity.
                throw new DbEntityValidationException(e.Message + " The validation errors are: " + fullErrorMessage, e.EntityValidationErrors);
            }
        }

        /// <summary>
        /// Every context is built from CodexSSt.ConnectionString, so a new context never needs a
        /// connection argument.
        /// </summary>
        public DokumentenmanagementEntities()
            : base(EfConnectionStringHelper.ExtractConnectionString(CodexSSt.ConnectionString)) { }

        static DokumentenmanagementEntities() {
            // Die Tabellen legt db/Dokumentenmanagement.sql an; EF prüft oder erzeugt kein Schema.
            Database.SetInitializer<DokumentenmanagementEntities>(null);
        }

        /// <summary>
        /// Code-first mapping over the entity classes: one table per DbSet under the set's name, key ID
        /// (identity). Properties of entity or list type are loaded by hand in the classes and are no columns.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder) {
            modelBuilder.Conventions.Remove<System.Data.Entity.ModelConfiguration.Conventions.PluralizingTableNameConvention>();
            modelBuilder.Types().Configure(c => {
                foreach (var prop in c.ClrType.GetProperties()) {
                    var t = Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType;
                    if (!(t.IsPrimitive || t == typeof(string) || t == typeof(DateTime) || t == typeof(decimal) || t == typeof(byte[]))) {
                        c.Ignore(prop);
                    }
                }
            });
            // Längen wie in db/Dokumentenmanagement.sql; DokumentDA kürzt die Texte danach (EfEntityMetaData.GetMaxLength).
            var dok = modelBuilder.Entity<Dokumente>();
            dok.Property(d => d.Filename).HasMaxLength(260);
            dok.Property(d => d.FilenameMitPfad).HasMaxLength(1000);
            dok.Property(d => d.Schlagworte).HasMaxLength(1000);
            dok.Property(d => d.Bezeichnung).HasMaxLength(500);
            dok.Property(d => d.ErstelltDurch).HasMaxLength(100);
            dok.Property(d => d.BearbStatus).HasMaxLength(100);
            dok.Property(d => d.DatenQuelle).HasMaxLength(100);
        }

        /// <summary>
        /// Returns the Entity from the Database or the concurrently added entity if exists
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="searchCondition"></param>
        /// <returns></returns>
        public T FindEntity<T>(Expression<Func<T, bool>> searchCondition) where T : class {
            // The database is queried before the local context, so a saved match wins over an
            // added one that is not saved yet.
            var result = Set<T>().FirstOrDefault(searchCondition);

            // Result not found in Database, search in local Unsaved Context
            if (result == null) {
                // Entities that are added but not saved are not in the database yet, so the
                // compiled predicate is run against the change tracker instead.
                result = ChangeTracker.Entries<T>()
                    .Where(c => c.State == EntityState.Added)
                    .Select(c => c.Entity)
                    .FirstOrDefault(searchCondition.Compile());
            }
            // Result found in Database, remove if in Local Context
            else if (Entry(result).State == EntityState.Deleted) {
                // An entity that is deleted in this context but not yet saved counts as not found;
                // another match from the database or the added entities takes its place.
                result = FindEntities(searchCondition).FirstOrDefault();
            }

            return result;
        }

        /// <summary>
        /// Returns the Entities from the Database together with the concurrently added entities
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="searchCondition"></param>
        /// <returns></returns>
        public List<T> FindEntities<T>(Expression<Func<T, bool>> searchCondition) where T : class {
            // Materialized first so the Deleted state can be checked in memory; a list with no
            // matches is empty, not null.
            var dbList = Set<T>().Where(searchCondition).ToList().Where(c => Entry(c).State != EntityState.Deleted).ToList();
            var contextList = ChangeTracker.Entries<T>()
                .Where(c => c.State == EntityState.Added)
                .Select(c => c.Entity)
                .Where(searchCondition.Compile())
                .ToList();

            // Added entities are appended after the database rows, so results that are not saved
            // yet always come last.
            dbList.AddRange(contextList);
            return dbList;
        }
    }
}
