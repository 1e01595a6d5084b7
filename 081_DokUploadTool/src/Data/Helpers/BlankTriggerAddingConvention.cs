/*
 * Adds an EF Core convention that runs while the model is finalized, after OnModelCreating. For
 * every entity type, it gives the main table, and each split-table fragment, a trigger named after
 * the table plus "_Trigger". For example, table "Orders" gets "Orders_Trigger". It skips a table
 * when a trigger declared on that entity type already has a database name for that table.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Metadata.Builders;
using Microsoft.EntityFrameworkCore.Metadata.Conventions;

namespace DokUploadTool.Data.Helpers;

// Adds a blank trigger to every mapped table that has no trigger declared yet.
internal class BlankTriggerAddingConvention : IModelFinalizingConvention
{
    public virtual void ProcessModelFinalizing(
        IConventionModelBuilder modelBuilder,
        IConventionContext<IConventionModelBuilder> context)
    {
        foreach (var entityType in modelBuilder.Metadata.GetEntityTypes())
        {
            var table = StoreObjectIdentifier.Create(entityType, StoreObjectType.Table);
            // A trigger that is declared but not mapped to this table yields a null name, so it
            // does not stop the blank trigger from being added.
            if (table != null
                && entityType.GetDeclaredTriggers().All(t => t.GetDatabaseName(table.Value) == null))
            {
                // Derived types under table-per-hierarchy share the root's table, so only the root
                // adds the trigger there.
                if (entityType.BaseType == null
                    || entityType.GetMappingStrategy() != RelationalAnnotationNames.TphMappingStrategy)
                {
                    entityType.Builder.HasTrigger(table.Value.Name + "_Trigger", fromDataAnnotation: false);
                }
            }
            // Entity splitting maps parts of one type to further tables; each of those tables gets
            // its own check and trigger.
            foreach (var fragment in entityType.GetMappingFragments(StoreObjectType.Table))
            {
                if (entityType.GetDeclaredTriggers().All(t => t.GetDatabaseName(fragment.StoreObject) == null))
                {
                    entityType.Builder.HasTrigger(fragment.StoreObject.Name + "_Trigger", fromDataAnnotation: false);
                }
            }
        }
    }
}
