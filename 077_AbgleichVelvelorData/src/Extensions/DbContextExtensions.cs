using Microsoft.EntityFrameworkCore;

namespace AbgleichVelvelor.Data.Extensions
{
    public static class DbContextExtensions
    {
        /// <summary>
        /// Cuts the text of every added or modified entry to the column length of its property
        /// (HasMaxLength), so a save never fails with a truncation error.
        /// </summary>
        public static void AutoTruncateStringToMaxLength(this DbContext dbContext)
        {
            foreach (var entry in dbContext.ChangeTracker.Entries().Where(e => e.State == EntityState.Added || e.State == EntityState.Modified))
            {
                foreach (var property in entry.Properties.Where(p => p.Metadata.ClrType == typeof(string)))
                {
                    int? maxLength = property.Metadata.GetMaxLength();
                    if (maxLength.HasValue && property.CurrentValue is string text && text.Length > maxLength.Value)
                    {
                        property.CurrentValue = text.Substring(0, maxLength.Value);
                    }
                }
            }
        }
    }
}
