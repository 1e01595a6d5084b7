/*
 * Collects candidate values for each invoice field, plus supplier hints such as IBANs and tax IDs,
 * in public lists, then picks one value per field and identifies the supplier. AnalyzeResults
 * reads the candidate lists, sets each chosen property, adjusts candidate Precision scores and
 * rebuilds the matching context lists ordered by Precision. SearchForLieferant reads KundenNr,
 * which only AnalyzeResults assigns, so it should run after AnalyzeResults. Both methods use the
 * injected database function object and log exceptions instead of rethrowing them.
 */
using Aspose.Pdf;
using NLog;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using Syncfusion.Pdf.Parsing;

namespace ProfiBuchen
{
    class InvoiceValues
    {
        public string LieferantNr { get; private set; }
        public string ArtDerBuchung { get; private set; }
        public string RechnungsNr { get; private set; }
        public string KundenNr { get; private set; }
        public double Rechnungsbetrag { get; private set; }
        public DateTime Rechnungsdatum { get; private set; }
        public double Mwst { get; private set; }
        public string ProjektNr { get; private set; }
        /// <summary>
        /// The setters are private, but the lists stay mutable; this class never adds to them and
        /// only reads them and changes the Precision of their items.
        /// </summary>
        public List<StringValue> ArtenDerBuchung { get; private set; } = new List<StringValue>();
        public List<StringValue> RechnungsNrs { get; private set; } = new List<StringValue>();
        public List<StringValue> KundenNrs { get; private set; } = new List<StringValue>();
        public List<DoubleValue> Rechnungsbetrags { get; private set; } = new List<DoubleValue>(); 
        public List<DateValue> Rechnungsdatums { get; private set; } = new List<DateValue>();
        public List<DoubleValue> Mwsts { get; private set; } = new List<DoubleValue>();
        public List<StringValue> ProjektNrs { get; private set; } = new List<StringValue>();

        /// <summary>
        /// AnalyzeResults replaces these lists with the raw Value of each candidate, highest
        /// Precision first; it does not append to the initial empty lists.
        /// </summary>
        public List<string> ArtenDerBuchungContext = new List<string>();
        public List<string> RechnungsNrContext = new List<string>();
        public List<string> KundenNrContext = new List<string>();
        public List<string> RechnungsbetragsContext = new List<string>();
        public List<string> RechnungsdatumContext = new List<string>();
        public List<string> MwstContext = new List<string>();
        public List<string> ProjektNrContext = new List<string>();
        /// <summary>
        /// SearchForLieferant reads Ibans, UstIds, Mails and Websites; Names, Streets and SteuerNrs
        /// are not read anywhere in this class.
        /// </summary>
        public List<string> Ibans = new List<string>();
        public List<string> Names = new List<string>();
        public List<string> Streets = new List<string>();
        public List<string> UstIds = new List<string>();
        public List<string> SteuerNrs = new List<string>();
        public List<string> Mails = new List<string>();
        public List<string> Websites = new List<string>();

        private readonly IDatabaseFunction _dbFunction;

        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();


        public InvoiceValues(IDatabaseFunction dbFunction)
        {
            _dbFunction = dbFunction;
        }

        /// <summary>
        /// Untersucht werden die Übergebenen Werte und die Funktion versucht den Rest anhand der Trefferwahrscheinlichkeit auszufüllen.
        /// </summary>
        public void AnalyzeResults()
        {
            // One try covers every section, so an exception skips the remaining sections, keeps
            // properties already set and is only logged.
            try
            {
                #region Art der Buchung

                // A sole candidate is taken as certain and its Precision forced to 100; with no
                // candidates ArtDerBuchung keeps its previous value.
                if (ArtenDerBuchung.Count == 1)
                {
                    ArtDerBuchung = ArtenDerBuchung[0].ValueFormatted;

                    ArtenDerBuchung[0].Precision = 100;

                }
                else
                if (ArtenDerBuchung.Count > 1)
                {
                    // With several candidates the highest Precision wins; OrderByDescending is
                    // stable, so on a tie the candidate added first wins.
                    ArtDerBuchung = ArtenDerBuchung.OrderByDescending(a => a.Precision).First().ValueFormatted;
                }
                ArtenDerBuchungContext = ArtenDerBuchung.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();
                #endregion



                #region Rechnungsnummer

                if (RechnungsNrs.Count == 1)
                {
                    RechnungsNr = RechnungsNrs[0].ValueFormatted;

                    RechnungsNrs[0].Precision = 100;
                }
                else
                if (RechnungsNrs.Count > 1)
                {
                    // ermittel den besten Treffwer nach Trefferwahrscheinlichkeit
                    RechnungsNr = RechnungsNrs.OrderByDescending(a => a.Precision).First().ValueFormatted;
                }
                RechnungsNrContext = RechnungsNrs.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();

                #endregion


                #region KundenNr

                if (KundenNrs.Count == 1)
                {
                    KundenNr = KundenNrs[0].ValueFormatted;
                    KundenNrs[0].Precision = 100;
                }
                else
                if (KundenNrs.Count > 1)
                {
                    // ermittel den besten Treffwer nach Trefferwahrscheinlichkeit
                    KundenNr = KundenNrs.OrderByDescending(a => a.Precision).First().ValueFormatted;
                }
                KundenNrContext = KundenNrs.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();

                #endregion

                #region Rechnungsdatum
                if (Rechnungsdatums.Count == 1)
                {
                    Rechnungsdatum = Rechnungsdatums[0].ValueFormatted;
                    // A lone date with Precision 75 keeps that score instead of being raised to
                    // 100.
                    if (Rechnungsdatums[0].Precision != 75)
                    {
                        Rechnungsdatums[0].Precision = 100;
                    }
                }
                else
                if (Rechnungsdatums.Count > 1)
                {
                    // Ties on Precision go to the lowest page number, then to the larger YIndent
                    // of the first found fragment. Example: two dates at Precision 50 on page 1
                    // with YIndent 700 and 120 yield the one at 700.
                    var firstDate = Rechnungsdatums.OrderByDescending(a => a.Precision).ThenBy(a => a.FoundTexts[0].fragment.Page.Number).ThenByDescending(a => a.FoundTexts[0].fragment.Position.YIndent).First();
                    Rechnungsdatum = firstDate.ValueFormatted;
                }
                else
                if (Rechnungsdatums.Count == 0)
                {
                    // Unlike the other fields, a missing date does not keep the previous value but
                    // falls back to today.
                    Rechnungsdatum = DateTime.Today;
                }
                RechnungsdatumContext = Rechnungsdatums.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();
                
                #endregion

                #region Rechnungsbetag

                if (Rechnungsbetrags.Count == 1)
                {
                    Rechnungsbetrag = Rechnungsbetrags[0].ValueFormatted;

                    Rechnungsbetrags[0].Precision = 100;
                }
                else
                if (Rechnungsbetrags.Count > 1)
                {
                    // Ties on Precision prefer the higher Page, then a last fragment whose XIndent
                    // lies right of half the page width URX (true sorts before false when
                    // descending), then the smaller YIndent. Example: on a page with URX 600,
                    // equal amounts at XIndent 450 and 100 yield the one at 450, since 450 > 300.
                    var firstBetrag = Rechnungsbetrags.OrderByDescending(a => a.Precision).ThenByDescending(a => a.Page).ThenByDescending(a => a.FoundTexts[a.FoundTexts.Count - 1].fragment.Position.XIndent > a.FoundTexts[a.FoundTexts.Count - 1].fragment.Page.Rect.URX / 2).ThenBy(a => a.FoundTexts[a.FoundTexts.Count - 1].fragment.Position.YIndent).First();
                    Rechnungsbetrag = firstBetrag.ValueFormatted;
                }
                RechnungsbetragsContext = Rechnungsbetrags.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();
                #endregion

                #region MwSt
                if (Mwsts.Count == 1)
                {
                    Mwst = Mwsts[0].ValueFormatted;

                    Mwsts[0].Precision = 100;
                }
                else
                if (Mwsts.Count > 1)
                {
                    Mwst = Mwsts.OrderByDescending(a => a.Precision).First().ValueFormatted;
                }
                MwstContext = Mwsts.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();

                #endregion

                #region ProjektNr

                // Here Precision is overwritten by a database check before selection: 100 when a
                // project search term exists for the raw Value, otherwise 1, so known projects win
                // below.
                foreach (var value in ProjektNrs)
                {
                    if (!string.IsNullOrEmpty(_dbFunction.GetProjektSuchbegriff(value.Value)))
                    {
                        value.Precision = 100;
                    }
                    else
                    {
                        value.Precision = 1;
                    }
                }

                if (ProjektNrs.Count == 1)
                {
                    // A sole candidate is chosen whatever its lookup result, and its Precision
                    // stays as set above.
                    ProjektNr = ProjektNrs[0].ValueFormatted;
                }
                else
                if (ProjektNrs.Count > 1)
                {
                    ProjektNr = ProjektNrs.OrderByDescending(a => a.Precision).First().ValueFormatted;
                }

                ProjektNrContext = ProjektNrs.OrderByDescending(a => a.Precision).Select(b => b.Value).ToList();

                #endregion
            }
            catch (Exception e)
            {
                Logger.Error(e, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Veruscht den Lieferanten des Dokumentes zu ermitteln und ihn wiederzugeben.
        /// Es wird versucht durch die Kundennr, USTID, Iban, Mail, web
        /// </summary>
        public string SearchForLieferant()
        {
            try
            {
                var lieferanten = new List<string>();
                bool showinfo = false;

                // The customer number match comes first; any count other than exactly one marks
                // the result as uncertain, which later shows the hint dialog.
                lieferanten = _dbFunction.FindLieferantenByKundenNr(KundenNr);
                if (lieferanten.Count != 1)
                {
                    showinfo = true;
                }

                // Fallbacks run in the order UStId, IBAN, then mail and web together, each only
                // while nothing has been found yet; hits for all values within a step are merged.
                if (lieferanten.Count == 0)
                {
                    //Check UStId
                    foreach (var ustid in UstIds)
                    {
                        lieferanten.AddRange(_dbFunction.FindLieferantenByUStId(ustid));
                    }

                }

                if (lieferanten.Count == 0)
                {
                    //Check IBAN
                    foreach (var iban in Ibans)
                    {
                        lieferanten.AddRange(_dbFunction.FindLieferantenByIban(iban));
                    }
                }

                if (lieferanten.Count == 0)
                {
                    //Check Mail
                    foreach (var mail in Mails)
                    {
                        lieferanten.AddRange(_dbFunction.FindLieferantenByMail(mail));
                    }

                    //Check Web
                    foreach (var web in Websites)
                    {
                        lieferanten.AddRange(_dbFunction.FindLieferantenByWeb(web));
                    }
                }

                // Succeeds only when all hits name the same supplier, so repeated hits for one
                // supplier still count as unique; two different suppliers lead to the empty
                // result.
                if (lieferanten.Distinct().Count() == 1)
                {
                    if (showinfo)
                    {
                        // The dialog blocks until the user confirms it; the suggested supplier is
                        // returned afterwards either way.
                        System.Windows.Forms.MessageBox.Show("Der Lieferant konnte nicht eindeutig ermittelt werden. Es wird Ihnen ein Lieferant vorgeschlagen, bitte überprüfen Sie den Vorschlag!\r\nWenn Sie bei den Lieferantenstammdaten die Kundennummer der jeweiligen Lieferanten erfassen, ist in den meisten Fällen eine sichere Erkennung möglich.", "Lieferant auslesen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    }

                    return lieferanten[0];
                }
            }
            catch (Exception i)
            {
                Logger.Error(i, MethodBase.GetCurrentMethod().Name);
            }

            // An empty string means no supplier or an ambiguous one, and is also returned after
            // any exception.
            return "";
        }
    }
}
