/*
 * Runs a staged, incremental data exchange between the Velvelor databases, a DMS database and a
 * remote service reached over HTTP with Basic authentication, all from one call to
 * PerformAbgleichAsync. Credentials come from the constructor or, when those are empty, from user
 * settings in CodexDb. One HttpClient wrapped in CodexServices is shared by every stage. An
 * optional DB-update phase runs first and aborts on its first failure. An optional exchange phase
 * then walks the tables in a fixed order, per company number taken either from the Sichten list or
 * from the single filter value. For each table, company and direction, a timestamp is read before
 * the step and posted after it succeeds.
 */
using AbgleichVelvelor.Shared;
using Calvario.Configuration;
using AbgleichVelvelor.Data;
using System.Net.Http.Json;
using System.Net.Http.Headers;
using System.Net;
using AbgleichVelvelor.Data.ModelVelvelor;
using AbgleichVelvelor.Lib.Utils;
using AbgleichVelvelor.Lib.DbUpdate;
using AbgleichVelvelor.Lib.Abgleich;
using System;
using Dokumentenmanagement.API;


namespace AbgleichVelvelor.Lib
{
    /// <summary>
    /// Holds connection settings, credentials and the Sichten list for one customer number. Each
    /// call to PerformAbgleichAsync builds its own HttpClient and worker objects from these fields,
    /// so the instance keeps no run state between calls.
    /// </summary>
    public class AbgleichService
    {
        private readonly ILogger _logger;
        private readonly IDokumentenmanagement _dokuMan;
        /// <summary>
        /// Customer number that prefixes the user name in the Basic credentials and is passed to
        /// every remote and worker call, so all timestamps and data of a run are keyed to it.
        /// </summary>
        private readonly string _kundenNummer;
        private readonly VelvelorDbSettings _velvelorDbSettings;
        private readonly string _dokuPath;
        /// <summary>
        /// When empty, PerformAbgleichAsync reads the value from the user settings database
        /// instead; _passwordServices is handled the same way.
        /// </summary>
        private readonly string _kennungServices;
        private readonly string _passwordServices;
        private readonly string _baseUrlServices;
        /// <summary>
        /// Each row carries optional company numbers per area (FirmenNr, Mitarb, Projek, Repara,
        /// Nachka). When no filter is given, each loop processes the non-null values of the
        /// matching column.
        /// </summary>
        private readonly List<Data.ModelVelvelor.XVELVELORGlobal_Sichten> _sichten;


        /// <summary>
        /// Passes empty strings for both service credentials, so a run with this constructor always
        /// reads the user name and password from the user settings database.
        /// </summary>
        public AbgleichService(
            ILogger logger,
            IDokumentenmanagement dokuMan,
            string kundenNummer,
            VelvelorDbSettings velvelorDbSettings,
            string dokuPath,
            string baseUrlServices,
            List<Data.ModelVelvelor.XVELVELORGlobal_Sichten> sichten)
            : this (logger, dokuMan, kundenNummer, velvelorDbSettings, dokuPath, "", "", baseUrlServices, sichten)
        {
        }

        public AbgleichService(
            ILogger logger,
            IDokumentenmanagement dokuMan,
            string kundenNummer,
            VelvelorDbSettings velvelorDbSettings,
            string dokuPath,
            string kennungServices,
            string passwordServices,
            string baseUrlServices,
            List<Data.ModelVelvelor.XVELVELORGlobal_Sichten> sichten)
        {
            _logger = logger;
            _dokuMan = dokuMan;
            _kundenNummer = kundenNummer;
            _velvelorDbSettings = velvelorDbSettings;
            _dokuPath = dokuPath;
            _kennungServices = kennungServices;
            _passwordServices = passwordServices;
            _baseUrlServices = baseUrlServices;
            _sichten = sichten;
        }


        /// <summary>
        /// A firmenNrFilter of 0 means all companies listed in _sichten for each area. Any other
        /// value restricts every per-company loop to that one number, even in areas where _sichten
        /// does not list it. The two flags switch the phases independently; with both false the
        /// method only resolves the credentials and returns true if it finds them.
        /// </summary>
        public async Task<bool> PerformAbgleichAsync(int firmenNrFilter, bool performDbUpdate, bool performAbgleich)
        {
            try
            {
                // Settings are read from CodexDb in user scope, using the server and login of the
                // Velvelor database settings with the provider forced to MsSql.
                var userDbSettings = new UserDbSettings(new DbConnectionSettings()
                { Server = _velvelorDbSettings.Server, UserId = _velvelorDbSettings.UserId, Password = _velvelorDbSettings.Password, DbProvider = DbProvider.MsSql },
                    Calvario.Configuration.DbName.CodexDb, Calvario.Configuration.Contract.SettingsDb.User, Calvario.Configuration.Contract.UserScope.Alpha);

                string benutzername = _kennungServices;
                if (string.IsNullOrEmpty(benutzername))
                {
                    // The out value replaces the empty constructor value. If the setting is
                    // missing or empty as well, the run stops before any HTTP client is created.
                    userDbSettings.TryReadSetting("AbgleichVelvelor", "Benutzername", out benutzername);
                    if (string.IsNullOrEmpty(benutzername))
                    {
                        _logger.Log("Der Abgleich wurde nicht initialisiert. Der Benutzername konnte nicht ermittelt werden.", Severity.Error);
                        return false;
                    }
                }
                string passwort = _passwordServices;
                if (string.IsNullOrEmpty(passwort))
                {
                    userDbSettings.TryReadSetting("AbgleichVelvelor", "Passwort", out passwort);
                    if (string.IsNullOrEmpty(passwort))
                    {
                        _logger.Log("Der Abgleich wurde nicht initialisiert. Das Passwort konnte nicht ermittelt werden.", Severity.Error);
                        return false;
                    }
                }

                HttpClient httpClient;
                if (!string.IsNullOrEmpty(_baseUrlServices) && _baseUrlServices.Contains("192."))
                {
                    httpClient = new HttpClient(new HttpClientHandler()
                    {
                        ClientCertificateOptions = ClientCertificateOption.Manual,
                        ServerCertificateCustomValidationCallback = (sender, cert, chain, sslPolicyErrors) => true
                    });
                }
                else
                {
                    httpClient = new HttpClient();
                }

                httpClient.DefaultRequestHeaders.Clear();
                // The string has the form customer;user:password before Base64 encoding. For
                // example, customer 4711, user u1 and password x give "4711;u1:x".
                var encodedLoginString = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes($"{_kundenNummer};{benutzername}:{passwort}"));
                // Because this is a default header, every request CodexServices sends through this
                // client carries the same credentials.
                httpClient.DefaultRequestHeaders.Add("Authorization", $"Basic {encodedLoginString}");


                var codexServices = new CodexServices(_baseUrlServices, httpClient);

                // DB updates run in a fixed order: Abgleich, Velvelor, each Velvelor company, then
                // DMS. The first one that returns false ends the method with false, so the
                // exchange phase is skipped too.
                if (performDbUpdate)
                {
                    _logger.Log("Führe DB-Update der Datenserver-Datenbank von AbgleichVelvelor aus...", Severity.Important);
                    var dbUpdater = new DatenserverDbUpdater(codexServices, _logger);
                    if (!await dbUpdater.PerformDbUpdateAbgleich(_kundenNummer))
                    {
                        return false;
                    }
                    _logger.Log("Führe DB-Update der Datenserver-Datenbank von Velvelor aus...", Severity.Important);
                    if (!await dbUpdater.PerformDbUpdateVelvelor(_kundenNummer))
                    {
                        return false;
                    }
                    // Companies follow the order of the FirmenNr values in _sichten; rows without
                    // a value are skipped.
                    var firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.FirmenNr.HasValue).Select(x => x.FirmenNr.Value).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        _logger.Log($"Führe DB-Update der Datenserver-Datenbank von Velvelor Mandant Nr. {firmenNr} aus...", Severity.Important);
                        if (!await dbUpdater.PerformDbUpdateVelvelorMandant(_kundenNummer, firmenNr))
                        {
                            return false;
                        }
                    }
                    _logger.Log("Führe DB-Update der Datenserver-Datenbank von DMS aus...", Severity.Important);
                    if (!await dbUpdater.PerformDbUpdateDMS(_kundenNummer))
                    {
                        return false;
                    }
                    dbUpdater = null;
                }

                // Collects failures of the exchange phase without stopping it, so later tables
                // still run. The flag also gates the final document deletions and decides the
                // return value.
                bool performingErrors = false;

                if (performAbgleich)
                {
                    _logger.Log("Codex Abgleich gestartet!", Severity.Important);
                    // One progress object is shared by the Projekte, Reparaturen and Synchro
                    // steps. Its handler prints the whole-number percentage to the console each
                    // time ProgressPercent changes.
                    var progress = new ProgressViewModel();
                    progress.PropertyChanged += (s, e) =>
                    {
                        if (e.PropertyName == nameof(progress.ProgressPercent))
                        {
                            Console.WriteLine($"{(s as ProgressViewModel)?.ProgressPercent:F0}% abgeschlossen");
                        }
                    };

                    var abgleich = new Abgleich.Abgleich(codexServices);
                    // Fetched once per run. It is passed to the Mitarbeiter, Projekte, Reparaturen
                    // and Synchro steps, and it is the value posted as the new last time after
                    // every successful step, including Sichten, Dokumente and Zeitwerte.
                    var zeitstempel = await abgleich.GetZeitstempel();
                    _logger.Log($"Aktueller Abgleich: {zeitstempel:dd.MM.yyyy HH:mm:ss}", Severity.Important);

                    _logger.Log("Mitarbeiter abgleichen von Velvelor", Severity.Important);
                    var tabelle = "Mitarbeiter";
                    // isUp is part of the timestamp key together with the table and company. It is
                    // true for steps that call AbgleichenVonVelvelor and false for the Dokumente
                    // and Zeitwerte steps that call AbgleichenZuVelvelor.
                    var isUp = true;

                    // With no filter, the loop takes the distinct Mitarb values in ascending
                    // order; for example, Mitarb values 3, null, 1, 3 give the loop 1 then 3.
                    var firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.Mitarb.HasValue).Select(x => x.Mitarb.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        var previousAbgleichTime = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp);
                        _logger.Log($"Letzter Abgleich {tabelle}_{(isUp? "Up" : "Down")}: {previousAbgleichTime:dd.MM.yyyy HH:mm:ss}", Severity.Important);
                        // Every company in this loop builds the worker with the global Velvelor
                        // connection string, while Projekte and Reparaturen use the
                        // company-specific one.
                        var mitarbeiter = new Mitarbeiter(codexServices, _logger, _velvelorDbSettings.ConnectionStringVelvelorGlobal);
                        
                        var success = await mitarbeiter.AbgleichenVonVelvelor(_kundenNummer, benutzername, passwort, previousAbgleichTime, zeitstempel);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        // The timestamp advances only after success. A failed company keeps its
                        // old time, so the same range is taken again on the next run.
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp, zeitstempel);
                        }
                    }

                    _logger.Log("Projekte abgleichen von Velvelor", Severity.Important);
                    tabelle = "Projekte";
                    isUp = true;
                    firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.Projek.HasValue).Select(x => x.Projek.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        var previousAbgleichTime = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp);
                        _logger.Log($"Letzter Abgleich {tabelle}_{(isUp ? "Up" : "Down")}: {previousAbgleichTime:dd.MM.yyyy HH:mm:ss}", Severity.Important);
                        // The connection string is built per company number, so each company's
                        // Projekte are read from that company's Velvelor database.
                        var projekte = new Projekte(codexServices, _logger, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr));

                        var success = await projekte.AbgleichenVonVelvelor(_kundenNummer, benutzername, passwort, previousAbgleichTime, zeitstempel, firmenNr, progress);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp, zeitstempel);
                        }
                    }

                    _logger.Log("Reparaturen abgleichen von Velvelor", Severity.Important);
                    tabelle = "Reparaturen";
                    isUp = true;
                    // Reparaturen companies come from the Repara column and otherwise follow the
                    // same pattern as Projekte.
                    firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.Repara.HasValue).Select(x => x.Repara.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        var previousAbgleichTime = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp);
                        _logger.Log($"Letzter Abgleich {tabelle}_{(isUp ? "Up" : "Down")}: {previousAbgleichTime:dd.MM.yyyy HH:mm:ss}", Severity.Important);
                        var reparaturen = new Reparaturen(codexServices, _logger, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr));

                        var success = await reparaturen.AbgleichenVonVelvelor(_kundenNummer, benutzername, passwort, previousAbgleichTime, zeitstempel, firmenNr, progress);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp, zeitstempel);
                        }
                    }

                    _logger.Log("Sichten abgleichen von Velvelor", Severity.Important);
                    tabelle = "Sichten";
                    isUp = true;

                    // Sichten are handled once for all companies, so company 0 serves as the key
                    // for their timestamp, both here and when posting.
                    var previousAbgleichTimeSichten = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, 0, isUp);
                    _logger.Log($"Letzter Abgleich {tabelle}_{(isUp ? "Up" : "Down")}: {previousAbgleichTimeSichten:dd.MM.yyyy HH:mm:ss}", Severity.Important);

                    // The same Sichten object is used for the transfer and for the deletion step
                    // that follows.
                    var sichten = new Sichten(codexServices, _logger, _velvelorDbSettings.ConnectionStringVelvelorGlobal);
                    {
                        var success = await sichten.AbgleichenVonVelvelor(_kundenNummer, previousAbgleichTimeSichten);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, 0, isUp, zeitstempel);
                        }
                    }

                    _logger.Log("Am Datenserver nicht mehr aktuelle Sichten löschen", Severity.Important);
                    {
                        // Deletion runs even if the transfer above failed. It has no timestamp of
                        // its own, and a failure only sets performingErrors.
                        var success = await sichten.LoescheVonVelvelor(_kundenNummer);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                    }

                    _logger.Log("Synchro-Einträge abgleichen von Velvelor", Severity.Important);
                    tabelle = "Synchro";
                    isUp = true;
                    // Synchro uses the Projek companies. For each company, entries are transferred
                    // first and outdated ones are then deleted; the deletion runs whether or not
                    // the transfer succeeded.
                    firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.Projek.HasValue).Select(x => x.Projek.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        var previousAbgleichTime = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp);
                        _logger.Log($"Letzter Abgleich {tabelle}_{(isUp ? "Up" : "Down")}: {previousAbgleichTime:dd.MM.yyyy HH:mm:ss}", Severity.Important);
                        var synchro = new Synchro(codexServices, _logger, _velvelorDbSettings.ConnectionStringVelvelorGlobal);
                        // Unlike the deletion below, this call receives no company number,
                        // although the timestamp read and posted around it is keyed per company.
                        var success = await synchro.AbgleichenVonVelvelor(_kundenNummer, benutzername, passwort, previousAbgleichTime, zeitstempel, progress);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp, zeitstempel);
                        }

                        _logger.Log("Am Datenserver nicht mehr aktuelle Projekt-Synchro-Einträge löschen", Severity.Important);
                        {
                            var success2 = await synchro.LoescheVonVelvelor(_kundenNummer, benutzername, passwort, firmenNr);
                            if (!success2)
                            {
                                performingErrors = true;
                            }
                        }
                    }

                    _logger.Log("Hauptkategorien abgleichen von DMS", Severity.Important);
                    {
                        // Hauptkategorien and then Unterkategorien run once against the DMS
                        // database, without reading or posting any timestamp.
                        var hauptkategorien = new Abgleich.Hauptkategorien(codexServices, _logger, _velvelorDbSettings.ConnectionStringDms);
                        var success = await hauptkategorien.AbgleichenVonVelvelor(_kundenNummer, benutzername, passwort);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                    }

                    _logger.Log("Unterkategorien abgleichen von DMS", Severity.Important);
                    {
                        var unterkategorien = new Abgleich.Unterkategorien(codexServices, _logger, _velvelorDbSettings.ConnectionStringDms);
                        var success = await unterkategorien.AbgleichenVonVelvelor(_kundenNummer, benutzername, passwort);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                    }

                    _logger.Log("Dokumente abgleichen zu DMS", Severity.Important);
                    tabelle = "Dokumente";
                    // Dokumente use isUp false with AbgleichenZuVelvelor. The worker gets the
                    // document management interface, the document path and three connection
                    // strings: DMS, the company database and the global database.
                    isUp = false;
                    firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.Projek.HasValue).Select(x => x.Projek.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        var previousAbgleichTime = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp);
                        _logger.Log($"Letzter Abgleich {tabelle}_{(isUp ? "Up" : "Down")}: {previousAbgleichTime:dd.MM.yyyy HH:mm:ss}", Severity.Important);
                        var dokumente = new Abgleich.Dokumente(codexServices, _logger, _dokuMan, _dokuPath, _velvelorDbSettings.ConnectionStringDms, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr), _velvelorDbSettings.ConnectionStringVelvelorGlobal);

                        // Only the previous time is passed here, not zeitstempel, but zeitstempel
                        // is still the value posted after success.
                        var success = await dokumente.AbgleichenZuVelvelor(_kundenNummer, benutzername, passwort, previousAbgleichTime);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp, zeitstempel);
                        }
                    }

                    _logger.Log("Zeitwerte abgleichen zu Velvelor", Severity.Important);
                    tabelle = "Zeitwerte";
                    isUp = false;
                    // Zeitwerte companies come from the Nachka column, and each one opens its own
                    // company database.
                    firmenNrFilterList = firmenNrFilter == 0 ? _sichten.Where(x => x.Nachka.HasValue).Select(x => x.Nachka.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                    foreach (var firmenNr in firmenNrFilterList)
                    {
                        var previousAbgleichTime = await abgleich.GetLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp);
                        _logger.Log($"Letzter Abgleich {tabelle}_{(isUp ? "Up" : "Down")}: {previousAbgleichTime:dd.MM.yyyy HH:mm:ss}", Severity.Important);
                        var zeitwerte = new Zeitwerte(codexServices, _logger, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr));

                        var success = await zeitwerte.AbgleichenZuVelvelor(_kundenNummer, firmenNr, benutzername, passwort, previousAbgleichTime);
                        if (!success)
                        {
                            performingErrors = true;
                        }
                        if (success)
                        {
                            await abgleich.PostLetzterAbgleich(_kundenNummer, tabelle, firmenNr, isUp, zeitstempel);
                        }
                    }

                    // Runs LoescheDoksOhneSynchroHaken only if every earlier step of the exchange
                    // phase succeeded; a single failure skips both deletion loops for this run.
                    if (!performingErrors)
                    {
                        _logger.Log("Dokumente ohne Projekt-Synchro-Haken auf Datenserver löschen", Severity.Important);
                        {
                            var firmenNrFilterListDk = firmenNrFilter == 0 ? _sichten.Where(x => x.Projek.HasValue).Select(x => x.Projek.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                            foreach (var firmenNr in firmenNrFilterListDk)
                            {
                                var dokumente = new Abgleich.Dokumente(codexServices, _logger, _dokuMan, _dokuPath, _velvelorDbSettings.ConnectionStringDms, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr), _velvelorDbSettings.ConnectionStringVelvelorGlobal);
                                // The third argument is false for the Projek companies here and
                                // true for the Repara companies below. A failure sets
                                // performingErrors, but the remaining companies are still
                                // processed.
                                if (!await dokumente.LoescheDoksOhneSynchroHaken(_kundenNummer, firmenNr, false))
                                {
                                    performingErrors = true;
                                }
                            }
                        }
                        _logger.Log("Dokumente ohne Reparatur-Synchro-Haken auf Datenserver löschen", Severity.Important);
                        {
                            var firmenNrFilterListDk = firmenNrFilter == 0 ? _sichten.Where(x => x.Repara.HasValue).Select(x => x.Repara.Value).Distinct().OrderBy(x => x).ToList() : new List<int> { firmenNrFilter };
                            foreach (var firmenNr in firmenNrFilterListDk)
                            {
                                var dokumente = new Abgleich.Dokumente(codexServices, _logger, _dokuMan, _dokuPath, _velvelorDbSettings.ConnectionStringDms, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr), _velvelorDbSettings.ConnectionStringVelvelorGlobal);
                                if (!await dokumente.LoescheDoksOhneSynchroHaken(_kundenNummer, firmenNr, true))
                                {
                                    performingErrors = true;
                                }
                            }
                        }
                    }
                }
                // True when no step failed. When performAbgleich is false, this is true whenever
                // the DB-update phase, if requested, completed.
                return !performingErrors;
            }
            catch (Exception ex)
            {
                // Any exception escaping a step is logged and turns into false. Timestamps already
                // posted for earlier steps are not rolled back here.
                _logger.Log(ex, "Es ist ein unerwarteter Fehler aufgetreten");
                return false;
            }
        }
    }
}
