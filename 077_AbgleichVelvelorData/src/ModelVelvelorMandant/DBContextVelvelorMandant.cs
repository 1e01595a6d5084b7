/*
 * Adds a constructor that takes a connection string, sets up SQL Server with NetTopologySuite
 * spatial support when no options were supplied, and routes all four SaveChanges overloads through
 * AutoTruncateStringToMaxLength before the base save.
 */
using System.Threading;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using AbgleichVelvelor.Data.Extensions;
namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class DBContextVelvelorMandant: DbContext
{
    public DBContextVelvelorMandant(string connection)
    {
        ConnectionString = connection;
    }
    public string ConnectionString { get; set; }



    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        // Options passed to a constructor take precedence; this fallback applies only when they
        // did not configure a provider.
        if (!optionsBuilder.IsConfigured)
        {
            optionsBuilder.UseSqlServer(ConnectionString, x =>
            {
                x.UseNetTopologySuite();
            });
        }
    }

    public override int SaveChanges()
    {
        // Runs before the base save, so any changes it makes to tracked entities are written in
        // the same call.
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
}
