/*
 * Syncs employee records in both directions between the Velvelor database and the Codex service.
 * One method pulls employees changed since a given time, updating rows that match by
 * MitarbeiterGUID and inserting the rest. The other collects rows changed after the last run, or
 * never stamped, and posts them together with the current run time. Both methods return false and
 * log on failure.
 */
using System.Reflection;
using AbgleichVelvelor.Data.ModelVelvelor;
using AbgleichVelvelor.Lib.Utils;
using AbgleichVelvelor.Shared;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Mitarbeiter
    {
        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly string _connectionString;

        public Mitarbeiter(CodexServices swaggerClient, ILogger logger, string connectionString)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionString = connectionString;
        }

        /// <summary>
        /// Each employee is saved on its own, so rows processed before an exception stay stored.
        /// </summary>
        public async Task<bool> AbgleichenZuVelvelor(string kundeNr, string kennungServices, string passwordServices, DateTime lastUpdate)
        {
            try
            {
                ICollection<Velvelor_Mitarbeiter> dtos = await _swaggerClient.GetGeanderteMitarbeiterV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", lastUpdate);
                using (DBContextVelvelor context = new DBContextVelvelor(_connectionString))
                {
                    foreach (Velvelor_Mitarbeiter dto in dtos)
                    {
                        Data.ModelVelvelor.Velvelor_Mitarbeiter? model;
                        model = context.Velvelor_Mitarbeiters.Where(c => c.MitarbeiterGUID == dto.MitarbeiterGUID).FirstOrDefault();
                        if (model != null)
                        {
                            int recNr = model.RecordNr;
                            // Copies only the public instance properties declared on the transfer
                            // type onto the existing row. The local RecordNr is saved before and
                            // restored after, so the service's value does not replace it.
                            Mapper.Map(dto, model, BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
                            model.RecordNr = recNr;
                        }
                        else
                        {
                            model = dto.Convert<Velvelor_Mitarbeiter, Data.ModelVelvelor.Velvelor_Mitarbeiter>();
                            // RecordNr is reset to 0 so the service's number is not carried into
                            // the new row.
                            model.RecordNr = 0;
                            context.Velvelor_Mitarbeiters.Add(model);
                        }
                        context.SaveChanges();
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Mitarbeiter zu Velvelor");
                return false;
            }
        }

        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, string kennungServices, string passwordServices, DateTime lastUpdate, DateTime curUpdate)
        {
            try
            {
                PostResult? postResult;
                using (DBContextVelvelor context = new DBContextVelvelor(_connectionString))
                {
                    // Rows without GeaendertWann count as changed, so they are sent on every run.
                    List<Data.ModelVelvelor.Velvelor_Mitarbeiter> geaenderteMitarbeiter = context.Velvelor_Mitarbeiters.Where(c => !c.GeaendertWann.HasValue || c.GeaendertWann > lastUpdate).ToList();
                    // Having nothing to send counts as success, and the service is not contacted.
                    if (geaenderteMitarbeiter.Count()==0d)
                        return true;
                    List<Velvelor_Mitarbeiter> dtos = new List<Velvelor_Mitarbeiter>();
                    geaenderteMitarbeiter.ForEach(c => dtos.Add(c.Convert<Data.ModelVelvelor.Velvelor_Mitarbeiter, Velvelor_Mitarbeiter>()));

                    // lastUpdate only selects the rows, while curUpdate is passed to the service
                    // with them.
                    postResult = await _swaggerClient.PostMitarbeiterV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", curUpdate, dtos);
                    if (postResult != null && postResult.Success)
                    {
                        context.SaveChanges();
                        return true;
                    }
                }
                _logger.Log("Fehler beim Abgleichen der Mitarbeiter von Velvelor\n" + (postResult == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : postResult.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Mitarbeiter von Velvelor");
                return false;
            }
        }
    }

}
