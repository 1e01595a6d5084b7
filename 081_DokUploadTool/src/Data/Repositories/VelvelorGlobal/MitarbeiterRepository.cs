/*
 * Reads staff lists from the shared staff database. Each call opens its own context from the
 * factory and disposes it once the list has been built. Both methods narrow by firm number when it
 * is nonzero, then pass any ordering to QueryHelper. The second method also drops staff whose
 * leaving date lies before the given day.
 */
using DokUploadTool.Data.Helpers;
using DokUploadTool.Data.Models.VelvelorGlobal;
using Microsoft.EntityFrameworkCore;

namespace DokUploadTool.Data.Repositories.VelvelorGlobal;
internal class MitarbeiterRepository
{
    private readonly IDbContextFactory<DbContextVelvelorGlobal> _contextFactory;

    public MitarbeiterRepository(IDbContextFactory<DbContextVelvelorGlobal> contextFactory)
    {
        _contextFactory = contextFactory;
    }

    public List<Velvelor_Mitarbeiter> GetListMitarbeiter(int firmenNr = 0, Func<IQueryable<Velvelor_Mitarbeiter>, IOrderedQueryable<Velvelor_Mitarbeiter>>? orderBy = null)
    {
        // A fresh context per call lets the repository be used from any thread without sharing
        // tracked state.
        using (DbContextVelvelorGlobal context = _contextFactory.CreateDbContext())
        {
            var query = context.Velvelor_Mitarbeiters.AsQueryable();
            if (firmenNr != 0)
            {
                query = query.Where(x => x.FirmenNr == firmenNr);
            }
            // No filter or includes are passed, so only the optional ordering is applied.
            query = QueryHelper<Velvelor_Mitarbeiter>.ProcessQuery(query, null, orderBy, "");

            // The list is built inside the using block because the query cannot run after the
            // context is disposed.
            return query.ToList();
        }
    }

    public List<Velvelor_Mitarbeiter> GetListNichtAusgetreteneMitarbeiter(DateTime today,int firmenNr = 0, Func<IQueryable<Velvelor_Mitarbeiter>, IOrderedQueryable<Velvelor_Mitarbeiter>>? orderBy = null)
    {
        using (DbContextVelvelorGlobal context = _contextFactory.CreateDbContext())
        {
            var query = context.Velvelor_Mitarbeiters.AsQueryable();
            if (firmenNr != 0)
            {
                query = query.Where(x => x.FirmenNr == firmenNr);
            }

            // The comparison includes the time of day: with today at midnight, a leaving date
            // equal to today stays and one a day earlier is dropped; with today at noon, a leaving
            // time of 08:00 that day is dropped.
            query = query.Where(x => x.DatumAustritt == null || x.DatumAustritt.Value >= today);

            query = QueryHelper<Velvelor_Mitarbeiter>.ProcessQuery(query, null, orderBy, "");

            return query.ToList();
        }
    }
}
