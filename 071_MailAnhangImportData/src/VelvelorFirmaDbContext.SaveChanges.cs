/*
 * Hooks every SaveChanges and SaveChangesAsync overload of the context: each calls the
 * AutoTruncateStringToMaxLength extension on this context first, then passes its arguments
 * unchanged to the DbContext base and returns the base result or task.
 */
using Codex.Data.EfCore;
using Microsoft.EntityFrameworkCore;

namespace MailAnhangImport.Data;

/// <summary>
/// A CUSTOMIZED SOURCE CODE TO EXTEND THE BUILDED CODE
/// </summary>
public partial class VelvelorFirmaDbContext
{
    public override int SaveChanges()
    {
        // Called before the base save so anything it alters on tracked entities is written in the
        // same save.
        this.AutoTruncateStringToMaxLength();
        return base.SaveChanges();
    }

    public override Task<int> SaveChangesAsync(
        CancellationToken cancellationToken = default
    )
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChangesAsync(cancellationToken);
    }

    public override int SaveChanges(bool acceptAllChangesOnSuccess)
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChanges(acceptAllChangesOnSuccess);
    }

    public override Task<int> SaveChangesAsync(
        bool acceptAllChangesOnSuccess,
        CancellationToken cancellationToken = default
    )
    {
        this.AutoTruncateStringToMaxLength();
        return base.SaveChangesAsync(acceptAllChangesOnSuccess, cancellationToken);
    }
}
