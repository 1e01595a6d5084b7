/*
 * Creates an ADO.NET settings repository for a given settings database name and company number.
 * Every repository it creates shares the server connection settings passed in once at
 * construction.
 */
using Calvario.Configuration.Repositories;

namespace Calvario.Configuration.Factories
{
    internal class EinstellungenRepositoryFactory : IEinstellungenRepositoryFactory
    {
        private readonly DbConnectionSettings _DbConnectionSettings;

        public EinstellungenRepositoryFactory(DbConnectionSettings dbConnectionSettings)
        {
            _DbConnectionSettings = dbConnectionSettings;
        }

        public IEinstellungenRepository Create(string dbName, int firmenNr) =>
            new EinstellungenRepositoryAdoNet(_DbConnectionSettings, dbName, firmenNr);
    }
}
