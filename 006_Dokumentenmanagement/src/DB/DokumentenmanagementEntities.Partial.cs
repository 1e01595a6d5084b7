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
            : base(CodexSSt.ConnectionString) { }

        /// <summary>
        /// The model comes from the database mapping, so building it code-first always throws.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder) {
            throw new UnintentionalCodeFirstException();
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
                // An entity that is deleted in this context but not yet saved counts as not found.
                result = null;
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
