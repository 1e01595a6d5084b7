/*
 * Pulls changed time values from the web service and upserts them into the tenant table
 * Nachka_ZeitwertDownloads. A record counts as existing when the project, repair, employee, wage
 * type, start and end all match. A match is overwritten from the DTO except for RecordNr.
 * Otherwise a new row is added with import and user fields reset. Changes are saved after every
 * record, and any exception is logged and returns false.
 */
using AbgleichVelvelor.Lib.Utils;

using AbgleichVelvelor.Shared;

using Microsoft.EntityFrameworkCore;

using System.Linq;
using System.Reflection;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Zeitwerte
    {
        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly string _connectionString;

        public Zeitwerte(CodexServices swaggerClient, ILogger logger, string connectionString)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionString = connectionString;
        }

        /// <summary>
        /// Data flows from the service into the local database, the opposite direction to the other
        /// sync classes. Records saved before an exception stay saved.
        /// </summary>
        public async Task<bool> AbgleichenZuVelvelor(string kundeNr, int firmenNr, string kennungServices, string passwordServices, DateTime lastUpdate)
        {
            try
            {
                var zeitwerte = await _swaggerClient.GetGeanderteZeitwerteV1Async(kundeNr, firmenNr, kennungServices, passwordServices, "ABGLEICH", "codex", lastUpdate);
                using (var context = new Data.ModelVelvelorMandant.DBContextVelvelorMandant(_connectionString))
                {
                    foreach (var dto in zeitwerte)
                    {
                        // Zeitwert in lokale DB upserten
                        Data.ModelVelvelorMandant.Nachka_ZeitwertDownload local;
                        // The service returns offsets, and they are converted to the machine's
                        // local time before comparison, so the match depends on that machine's
                        // time zone.
                        DateTime? beginn = dto.Beginn != null ? dto.Beginn.Value.LocalDateTime : null;
                        DateTime? ende = dto.Ende != null ? dto.Ende.Value.LocalDateTime : null;
                        // Both null and non-null Beginn and Ende take part in the match, so a
                        // record with an open end matches only a stored row whose Ende is also
                        // null.
                        local = context.Nachka_ZeitwertDownloads.FirstOrDefault(c => c.PrjNr == dto.PrjNr && c.Reparatur == dto.Reparatur && c.MitarbeiterNr == dto.MitarbeiterNr && c.LohnartNr == dto.LohnartNr && c.Beginn == beginn && c.Ende == ende);
                        if (local != null)
                        {
                            // Update
                            var recordNr = local.RecordNr;
                            // Copies only the public instance properties declared on the DTO type
                            // itself, onto the tracked entity.
                            Mapper.Map(dto, local, BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
                            // Restores the local key after the mapping, because the copied DTO
                            // value would otherwise replace it.
                            local.RecordNr = recordNr;
                        }
                        else
                        {
                            // Insert
                            var local2 = Copy.Convert<AbgleichVelvelor.Lib.Nachka_ZeitwertDownload, Data.ModelVelvelorMandant.Nachka_ZeitwertDownload>(dto);
                            // Zero, the default for an int, replaces whatever RecordNr the DTO
                            // carried.
                            local2.RecordNr = 0;
                            local2.Import = false;
                            // Starts the user fields as empty strings rather than null.
                            local2.DownloadVon = "";
                            local2.GeprüftVon = "";
                            local2.ImportiertVon = "";
                            context.Nachka_ZeitwertDownloads.Add(local2);
                        }
                        // Saving after every record lets a later DTO with the same key find the
                        // row just inserted, instead of adding a second copy.
                        context.SaveChanges();
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Zeitwerte zu Velvelor");
                return false;
            }
        }
    }
}
