/*
 * Read and write access to one settings table: look up a row by setting name and user id, insert,
 * update, or upsert.
 */
using Calvario.Configuration.DataClasses;

namespace Calvario.Configuration.Repositories
{
    internal interface IEinstellungenRepository
    {
        bool EinstellungSpeichern(string einstellung, string wert, string userId);

        Einstellungen GetByEinstellungUserId(string einstellung, string userId);

        void Insert(Einstellungen entity);

        bool Update(Einstellungen entity);
    }
}
