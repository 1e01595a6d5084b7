/*
 * Lets UserDbSettings obtain a settings repository per database and company.
 */
using Calvario.Configuration.Repositories;

namespace Calvario.Configuration.Factories
{
    internal interface IEinstellungenRepositoryFactory
    {
        IEinstellungenRepository Create(string dbName, int firmenNr);
    }
}
