/*
 * Reads Entity Framework conceptual-model facets for a string property chosen by a lambda.
 * GetFacets finds the property by its member name and entity type name, and GetMaxLength pulls the
 * MaxLength facet from it. GetMaxLength returns 0 when the property or the facet cannot be found.
 */
using System;
using System.Linq;
using System.Data.Entity;
using System.Data.Entity.Core.Metadata.Edm;
using System.Data.Entity.Infrastructure;
using DM.DAL;
using System.Linq.Expressions;

namespace Dokumentenmanagement.Utils
{
    public class EfEntityMetaData
    {
        public static int GetMaxLength<T>
                (DbContext context, Expression<Func<T, string>> column)
        {
            var facets = GetFacets(context, column);
            if (facets == null) return 0;

            Facet maxLength;
            // Passing true makes the facet lookup ignore case; if the facet is absent, maxLength
            // stays null.
            facets.TryGetValue("MaxLength", true, out maxLength);
            if (maxLength == null) return 0;
            // An unbounded (max) column has no limit.
            return maxLength.Value is int ? (int)maxLength.Value : int.MaxValue;
        }
   
        public static ReadOnlyMetadataCollection<Facet> GetFacets<T>
                (DbContext context, Expression<Func<T, string>> column)
        {
            var entType = typeof(T);
            var columnName =
                ((MemberExpression)column.Body).Member.Name;

            var cspaceEntityContainerMetaData = ((IObjectContextAdapter)context)
                                .ObjectContext.MetadataWorkspace.GetItems(DataSpace.CSpace);

            if (cspaceEntityContainerMetaData == null) { return null; }

            var cspaceEntityTypeMetaData =
                cspaceEntityContainerMetaData.Where(m => m.BuiltInTypeKind == BuiltInTypeKind.EntityType)
                .SelectMany(meta => ((EntityType)meta).Properties
                .Where(p => p.Name == columnName && p.TypeUsage.EdmType.Name == "String"));

            // Matching is by simple type name only, so entities with the same name in different
            // namespaces cannot be told apart and the first match wins.
            var cspaceEntityProperty = cspaceEntityTypeMetaData
                        .Where(p =>
                                ((EdmType)p.DeclaringType).Name == entType.Name
                                || entType.Name == ((EdmType)p.DeclaringType).Name).FirstOrDefault();

            return cspaceEntityProperty?.TypeUsage?.Facets;
        }
    }
}
