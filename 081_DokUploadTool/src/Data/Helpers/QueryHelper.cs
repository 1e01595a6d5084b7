/*
 * Applies an optional filter, comma-separated Include paths and an ordering to a query, in that
 * order, and returns the composed IQueryable without executing it.
 */
using Microsoft.EntityFrameworkCore;
using System.Linq.Expressions;

namespace DokUploadTool.Data.Helpers;

internal class QueryHelper<TEntity> where TEntity : class
{
    public static IQueryable<TEntity> ProcessQuery(
               IQueryable<TEntity> query,
               Expression<Func<TEntity, bool>>? filter = null,
               Func<IQueryable<TEntity>, IOrderedQueryable<TEntity>>? orderBy = null,
               string includeProperties = "")
    {
        if (filter != null)
        {
            query = query.Where(filter);
        }

        // Empty entries are dropped, so the default "" or "A,,B" adds no empty Include; spaces
        // around commas are kept as part of the path.
        foreach (string includeProperty in includeProperties.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
        {
            query = query.Include(includeProperty);
        }

        if (orderBy != null)
        {
            query = orderBy(query);
        }

        return query;
    }
}
