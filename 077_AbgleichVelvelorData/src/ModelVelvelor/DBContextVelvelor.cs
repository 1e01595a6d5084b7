/*
 * Adds the connection-string setup and the save overrides to the partial EF Core context whose
 * model is declared in the other part. The string constructor only stores the connection text, and
 * OnConfiguring later passes it to SQL Server with NetTopologySuite enabled. Each of the four
 * SaveChanges and SaveChangesAsync overloads first calls AutoTruncateStringToMaxLength and then
 * the base method, so every save path goes through the same step.
 */
using Microsoft.EntityFrameworkCore;
using AbgleichVelvelor.Data.Extensions;
using Microsoft.Extensions.Configuration;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class DBContextVelvelor : DbContext
    {
        /// <summary>
        /// OnConfiguring reads ConnectionString only when EF Core first initializes the context, so
        /// a new value set before first use is the one applied.
        /// </summary>
        public DBContextVelvelor(string connection)
        {
            this.ConnectionString = connection;
        }

        public string ConnectionString { get; set; }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            // Options passed through the options constructor make IsConfigured true, so this
            // branch is skipped and ConnectionString is ignored.
            if (!optionsBuilder.IsConfigured)
            {
                optionsBuilder.UseSqlServer(ConnectionString, x =>
                {
                    // Lets spatial column types map to NetTopologySuite geometry types.
                    x.UseNetTopologySuite();
                });
            }
        }

        public override int SaveChanges()
        {
            // Runs before the base save, so the tracked values are adjusted before any SQL is
            // generated.
            this.AutoTruncateStringToMaxLength();
            return base.SaveChanges();
        }

        public override System.Threading.Tasks.Task<int> SaveChangesAsync(System.Threading.CancellationToken cancellationToken = new System.Threading.CancellationToken())
        {
            this.AutoTruncateStringToMaxLength();
            return base.SaveChangesAsync(cancellationToken);
        }

        public override int SaveChanges(bool acceptAllChangesOnSuccess)
        {
            this.AutoTruncateStringToMaxLength();
            return base.SaveChanges(acceptAllChangesOnSuccess);
        }

        /// <summary>
        /// Same order as the other overloads; it must stay the same here so that async saves are
        /// not handled differently.
        /// </summary>
        public override System.Threading.Tasks.Task<int> SaveChangesAsync(bool acceptAllChangesOnSuccess, System.Threading.CancellationToken cancellationToken = new System.Threading.CancellationToken())
        {
            this.AutoTruncateStringToMaxLength();
            return base.SaveChangesAsync(acceptAllChangesOnSuccess, cancellationToken);
        }
    }
}
