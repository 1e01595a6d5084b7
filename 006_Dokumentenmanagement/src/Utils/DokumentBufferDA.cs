/*
 * Reads, writes and deletes byte content in a buffer table of type TEntity, keyed by document
 * GUID. Each operation has two overloads. One works on a context the caller supplies and never
 * saves, so the caller can batch several changes and must call SaveChanges itself. The other opens
 * its own context, delegates to the first and, for write and clear, saves immediately. A write is
 * refused unless a matching row already exists in Dokumente.
 */
namespace Dokumentenmanagement.Utils
{
    using System.Linq.Expressions;

    using Dokumentenmanagement.DB;

    using LinqKit;

    // Klasse für Datenbankzugriffe auf Buffer für Zwischenspeicherung von eingelesenen eMails und letzten abgelegten Dokumenten
    public class DokumentBufferDA<TEntity>
        where TEntity : class, IDokumentBuffer, new()
    {
        public static byte[] ReadDokContent(string dokumentGUID)
        {
            using (var context = new DokumentenmanagementEntities())
            {
                // Reading changes nothing, so this overload does not save.
                return ReadDokContent(context, dokumentGUID);
            }
        }

        public static byte[] ReadDokContent(
            DokumentenmanagementEntities context,
            string dokumentGUID)
        {
            var buffer = context.FindEntity<TEntity>(c => c.DokumentGUID == dokumentGUID);
            // Returns null when no buffer row exists for the GUID.
            return buffer?.Content;

        }

        public static bool Clear(string dokumentGUID)
        {
            using (var context = new DokumentenmanagementEntities())
            {
                var success = Clear(context, dokumentGUID);
                // SaveChanges runs even when nothing was removed; it then simply has no changes to
                // write.
                context.SaveChanges();
                return success;
            }
        }

        public static bool Clear(
            DokumentenmanagementEntities context,
            string dokumentGUID)
        {
            var buffer = context.FindEntity<TEntity>(c => c.DokumentGUID == dokumentGUID);
            if(buffer != null)
            {
                // Remove only marks the row as deleted; it is written when the caller saves.
                context.Set<TEntity>().Remove(buffer);
                return true;
            }
            return false;
        }

        public static bool WriteDokContent(string dokumentGUID, byte[] contentBytes)
        {
            using (var context = new DokumentenmanagementEntities())
            {
                var success = WriteDokContent(context, dokumentGUID, contentBytes);
                context.SaveChanges();
                return success;
            }
        }

        public static bool WriteDokContent(
            DokumentenmanagementEntities context,
            string dokumentGUID,
            byte[] contentBytes)
        {
            // Without a matching document, no buffer row is created and false is returned with the
            // context unchanged.
            var ok = context.FindEntity<Dokumente>(c => c.DokumentGUID == dokumentGUID);
            if (ok == null)
            {
                return false;
            }
            var buffer = context.FindEntity<TEntity>(c => c.DokumentGUID == dokumentGUID);
            if (buffer == null)
            {
                // A new row gets only its GUID here; the content assignment below applies to both
                // new and existing rows.
                buffer = new TEntity() {DokumentGUID = dokumentGUID};
                context.Set<TEntity>().Add(buffer);
            }
            // Existing content is overwritten completely, and a null array is stored as given.
            buffer.Content = contentBytes;
            return true;
        }

    }
}
