/*
 * Reads the record number of every Velvelor_Firma row through a fresh context from the injected
 * factory, and returns any error as a value instead of throwing it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using WinMailPro.Data.Entities.VelvelorGlobal;

namespace WinMailPro.Data.Repositories.VelvelorGlobal
{
    public class FirmenRepository
    {
        private readonly IDbContextFactory<DBContextVelvelorGlobal> _contextFactory;

        public FirmenRepository(IDbContextFactory<DBContextVelvelorGlobal> contextFactory)
        {
            _contextFactory = contextFactory;
        }

        public (List<int> FirmErgList, Exception ex) GetAllVelvelorFirmenNrs(
            Func<IQueryable<Velvelor_Firma>, IOrderedQueryable<Velvelor_Firma>>? orderBy = null)
        {
            try
            {
                // A new context for each call is disposed when the method ends, so the repository
                // keeps no context between calls.
                using var context = _contextFactory.CreateDbContext();
                IQueryable<Velvelor_Firma> query = context.Velvelor_Firmas.AsQueryable();

                // The projection fetches one column, and with no ordering the list keeps the
                // database's order.
                var firms = query.Select(f => f.RecordNr).ToList();
                return (firms, null);
            }
            catch (Exception ex)
            {
                // On failure the list is empty, so callers must check ex before reading an empty
                // list as no firms.
                return (new List<int>(), ex);
            }
        }
    }
}
