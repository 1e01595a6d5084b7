/*
 * Extracts invoice fields from a PDF with Aspose text search and fills an InvoiceValues object.
 * Parse runs a fixed sequence of field searches whose label and value patterns come from the
 * settings. It reports one progress step before each stage and returns null as soon as the
 * cancellation callback reports true. Label-based fields go through SearchForRegExAround, which
 * finds a label and looks for a value in rectangles to its right, below or left. The other fields
 * go through SearchForRegex, which matches a pattern directly and can narrow each hit with a value
 * pattern. The recognizer level sets the rectangle tolerance, whether fallback labels run, and how
 * many candidates are kept.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Aspose.Pdf;
using Aspose.Pdf.Text;
using NLog;
using ProfiBuchen.Settings;

namespace ProfiBuchen
{
    /// <summary>
    /// Keeps no per-document state in fields: each Parse call builds its own InvoiceValues and
    /// local absorbers, so one instance can parse several documents in turn.
    /// </summary>
    internal class InvoicePDFParser
    {
        /// <summary>
        /// Source of every regular expression, the per-field space options and the
        /// DirektVerbuchenNachka switch that Parse reads.
        /// </summary>
        private readonly ProfiBuchen.Settings.Settings _settings;
        /// <summary>
        /// Only handed on to the InvoiceValues constructor; the parser itself makes no calls on it.
        /// </summary>
        private readonly IDatabaseFunction _dbFunction;
        /// <summary>
        /// Invoked once per progress step; may be null, in which case the steps are not reported
        /// anywhere.
        /// </summary>
        private readonly Action _progressNextStep;
        /// <summary>
        /// Polled after progress steps; a true result makes Parse return null instead of a partly
        /// filled result.
        /// </summary>
        private readonly Func<bool> _isCancellationPending;

        /// <summary>
        /// Treats a missing callback as "not cancelled", so Parse runs to the end when no callback
        /// was given.
        /// </summary>
        private bool IsCancellationPending => _isCancellationPending?.Invoke() ?? false;

        /// <summary>
        /// Null-conditional call, so callers without a progress display can pass null.
        /// </summary>
        private void ProgressNextStep()
        {
            _progressNextStep?.Invoke();
        }

        /// <summary>
        /// Arguments are stored without checks; the two callbacks are guarded by null-conditional
        /// calls, while settings is read directly throughout Parse.
        /// </summary>
        public InvoicePDFParser(ProfiBuchen.Settings.Settings settings, IDatabaseFunction dbFunction, Action progressNextStep, Func<bool> isCancellationPending)
        {
            _settings = settings;
            _dbFunction = dbFunction;
            _progressNextStep = progressNextStep;
            _isCancellationPending = isCancellationPending;
        }

        /// <summary>
        /// Returns the filled InvoiceValues, or null if cancellation is seen at any check. Every
        /// run that is not cancelled reports exactly 13 progress steps: skipped blocks and shorter
        /// branches call ProgressNextStep as often as the longer path would, so a progress bar
        /// sized to 13 ends full. When rechnungsprüfung is true and DirektVerbuchenNachka is false,
        /// Buchungsart, RechnungsNr, KundenNr and Rechnungsdatum are not searched and their lists
        /// stay as the constructor left them.
        /// </summary>
        public InvoiceValues Parse(Document document, bool rechnungsprüfung, int recognizerLevel)
        {
            // Created with the database function before any search, so it exists even if the run
            // is later cancelled and discarded.
            InvoiceValues invoiceValues = new InvoiceValues(_dbFunction);
            // Most label searches look right of the label first, then below it; for each label,
            // hits are appended in that order.
            List<SearchDirection> searchDirections = new List<SearchDirection>
            {
                SearchDirection.right,
                SearchDirection.bottom
            };
            // This condition guards each of the first three blocks; every else branch only ticks
            // progress, three, two and three times, matching the steps of the searching path.
            if (!rechnungsprüfung || _settings.RechnungsPruefungsSettings.DirektVerbuchenNachka)
            {
                Logger.Debug("###### Buchungsart ######");
                ProgressNextStep();
                if (IsCancellationPending)
                {
                    return null;
                }
                // Only a label regex is given, so the whole matched text becomes the value. The
                // search is limited to page 1, from half its top coordinate upward; for a page
                // spanning y 0 to 842 that is y 421 to 842.
                ValueExtensions.AddValues(invoiceValues.ArtenDerBuchung, SearchForRegex(document, _settings.RegExes.ArtDerBuchungLabel1, "", 1, new Aspose.Pdf.Rectangle(document.Pages[1].Rect.LLX, document.Pages[1].Rect.URY / 2.0, document.Pages[1].Rect.URX, document.Pages[1].Rect.URY, true)));

                Logger.Debug("###### RechnungsNr ######");
                ProgressNextStep();
                if (IsCancellationPending)
                {
                    return null;
                }
                // The value must match Nummer and lie right of or below a RechNrLabel1 match;
                // SpaceAllowed_RechNr lets a number split by spaces be taken whole, at levels
                // above 0 other than 3.
                ValueExtensions.AddValues(invoiceValues.RechnungsNrs, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.RechNrLabel1, _settings.RegExes.Nummer, searchDirections, _settings.SearchOptions.SpaceAllowed_RechNr));
                // The second label runs only if the first found nothing, or at level 2, which
                // collects from both; the else branch ticks the step the skipped search would have
                // used.
                if (invoiceValues.RechnungsNrs.Count == 0 || recognizerLevel == 2)
                {
                    ProgressNextStep();
                    if (IsCancellationPending)
                    {
                        return null;
                    }
                    ValueExtensions.AddValues(invoiceValues.RechnungsNrs, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.RechNrLabel2, _settings.RegExes.Nummer, searchDirections, _settings.SearchOptions.SpaceAllowed_RechNr));
                }
                else
                {
                    ProgressNextStep();
                }
            }
            else
            {
                ProgressNextStep();
                ProgressNextStep();
                ProgressNextStep();
            }
            if (!rechnungsprüfung || _settings.RechnungsPruefungsSettings.DirektVerbuchenNachka)
            {
                Logger.Debug("###### KundeNr ######");
                ProgressNextStep();
                if (IsCancellationPending)
                {
                    return null;
                }
                // Same two-label scheme as RechnungsNr, with its own space option.
                ValueExtensions.AddValues(invoiceValues.KundenNrs, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.KundenNrLabel1, _settings.RegExes.Nummer, searchDirections, _settings.SearchOptions.SpaceAllowed_KundenNr));
                // At level 2 both customer-number labels always run, so their results are merged
                // into one list.
                if (invoiceValues.KundenNrs.Count == 0 || recognizerLevel == 2)
                {
                    ProgressNextStep();
                    if (IsCancellationPending)
                    {
                        return null;
                    }
                    ValueExtensions.AddValues(invoiceValues.KundenNrs, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.KundenNrLabel2, _settings.RegExes.Nummer, searchDirections, _settings.SearchOptions.SpaceAllowed_KundenNr));
                }
                else
                {
                    ProgressNextStep();
                }
            }
            else
            {
                ProgressNextStep();
                ProgressNextStep();
            }
            if (!rechnungsprüfung || _settings.RechnungsPruefungsSettings.DirektVerbuchenNachka)
            {
                Logger.Debug("###### Rechnungsdatum ######");
                ProgressNextStep();
                if (IsCancellationPending)
                {
                    return null;
                }
                // The date cascades through up to five sources: three labels, a place-plus-date
                // pattern and finally any date anywhere. The later sources run only when the first
                // label found nothing, or at level 2.
                ValueExtensions.AddValues(invoiceValues.Rechnungsdatums, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.DatumLabel1, _settings.RegExes.Datum, searchDirections, _settings.SearchOptions.SpaceAllowed_Datum));
                if (invoiceValues.Rechnungsdatums.Count == 0 || recognizerLevel == 2)
                {
                    ProgressNextStep();
                    if (IsCancellationPending)
                    {
                        return null;
                    }
                    ValueExtensions.AddValues(invoiceValues.Rechnungsdatums, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.DatumLabel2, _settings.RegExes.Datum, searchDirections, _settings.SearchOptions.SpaceAllowed_Datum));
                    ProgressNextStep();
                    if (IsCancellationPending)
                    {
                        return null;
                    }
                    ValueExtensions.AddValues(invoiceValues.Rechnungsdatums, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.DatumLabel3, _settings.RegExes.Datum, searchDirections, _settings.SearchOptions.SpaceAllowed_Datum));
                    // The combined regex finds a place label followed by a date, and passing Datum
                    // as the value regex cuts just the date out of that match. No step is ticked
                    // here, which keeps this block at three steps.
                    ValueExtensions.AddValues(invoiceValues.Rechnungsdatums, SearchForRegex(document, _settings.RegExes.DatumOrtLabel + _settings.RegExes.Datum, _settings.RegExes.Datum));
                    if (IsCancellationPending)
                    {
                        return null;
                    }
                    // A single date carrying a single found text from the labelled searches gets
                    // Precision 75.
                    if (invoiceValues.Rechnungsdatums.Count == 1 && invoiceValues.Rechnungsdatums[0].FoundTexts.Count == 1)
                    {
                        invoiceValues.Rechnungsdatums[0].Precision = 75.0;
                    }
                    // Last resort: any text matching Datum on any page, with no label. If exactly
                    // one date results, Precision becomes 50; at level 2 this can overwrite the 75
                    // set just above.
                    if (invoiceValues.Rechnungsdatums.Count == 0 || recognizerLevel == 2)
                    {
                        ValueExtensions.AddValues(invoiceValues.Rechnungsdatums, SearchForRegex(document, _settings.RegExes.Datum, ""));
                        if (invoiceValues.Rechnungsdatums.Count == 1 && invoiceValues.Rechnungsdatums[0].FoundTexts.Count == 1)
                        {
                            invoiceValues.Rechnungsdatums[0].Precision = 50.0;
                        }
                    }
                }
                else
                {
                    ProgressNextStep();
                    ProgressNextStep();
                }
            }
            else
            {
                ProgressNextStep();
                ProgressNextStep();
                ProgressNextStep();
            }
            // From here on, fields are searched whatever rechnungsprüfung is.
            ProgressNextStep();
            Logger.Debug("###### Rechnungsbetrag ######");
            if (IsCancellationPending)
            {
                return null;
            }
            // The combined regex catches a total label, separator and amount in one text run;
            // Betrag as the value regex then extracts only the amount.
            ValueExtensions.AddValues(invoiceValues.Rechnungsbetrags, SearchForRegex(document, _settings.RegExes.GesamtLabel + _settings.RegExes.SeparatorLabel + _settings.RegExes.Betrag, _settings.RegExes.Betrag), false);
            // NettoLabel is passed as the exclusion. Below level 2, a direction whose area holds
            // text matching NettoLabel yields no amount for that label.
            ValueExtensions.AddValues(invoiceValues.Rechnungsbetrags, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.GesamtLabel, _settings.RegExes.Betrag, searchDirections, _settings.SearchOptions.SpaceAllowed_Gesamt, _settings.RegExes.NettoLabel), false);
            // The second total label runs only when nothing was found yet, or at level 2.
            if (invoiceValues.Rechnungsbetrags.Count == 0 || recognizerLevel == 2)
            {
                ValueExtensions.AddValues(invoiceValues.Rechnungsbetrags, SearchForRegex(document, _settings.RegExes.GesamtLabel2 + _settings.RegExes.SeparatorLabel + _settings.RegExes.Betrag, _settings.RegExes.Betrag), false);
                ValueExtensions.AddValues(invoiceValues.Rechnungsbetrags, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.GesamtLabel2, _settings.RegExes.Betrag, searchDirections, _settings.SearchOptions.SpaceAllowed_Gesamt, _settings.RegExes.NettoLabel), false);
            }
            Logger.Debug("###### MWst ######");
            ProgressNextStep();
            if (IsCancellationPending)
            {
                return null;
            }
            // VAT rates: the combined pattern first, then a label search that also looks left of
            // the label, so a rate printed before its label can be found.
            ValueExtensions.AddValues(invoiceValues.Mwsts, SearchForRegex(document, _settings.RegExes.MwstLabel + _settings.RegExes.SeparatorLabel + _settings.RegExes.Prozent, _settings.RegExes.Prozent), true);
            ValueExtensions.AddValues(invoiceValues.Mwsts, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.MwstLabel, _settings.RegExes.Prozent, new List<SearchDirection>
            {
                SearchDirection.right,
                SearchDirection.bottom,
                SearchDirection.left
            }, _settings.SearchOptions.SpaceAllowed_Mwst), true);

            Logger.Debug("###### ProjeKtNr ######");
            ProgressNextStep();
            if (IsCancellationPending)
            {
                return null;
            }
            // Same two-label scheme, except both project-number searches share a single progress
            // step.
            ValueExtensions.AddValues(invoiceValues.ProjektNrs, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.ProjektNrLabel1, _settings.RegExes.Nummer, searchDirections, _settings.SearchOptions.SpaceAllowed_ProjektNr));
            // At level 2 both labels run even when the first already produced values.
            if (invoiceValues.ProjektNrs.Count == 0 || recognizerLevel == 2)
            {
                ValueExtensions.AddValues(invoiceValues.ProjektNrs, SearchForRegExAround(document, recognizerLevel, _settings.RegExes.ProjektNrLabel2, _settings.RegExes.Nummer, searchDirections, _settings.SearchOptions.SpaceAllowed_ProjektNr));
            }
            ProgressNextStep();
            if (IsCancellationPending)
            {
                return null;
            }
            // Called once all IValue lists are filled; the string fields below are collected
            // afterwards.
            invoiceValues.AnalyzeResults();
            ProgressNextStep();
            if (IsCancellationPending)
            {
                return null;
            }
            // Unlabelled patterns: each whole match anywhere in the document goes to
            // AddStringValues. These searches have no progress step or cancellation check of their
            // own.
            StringListExtension.AddStringValues(invoiceValues.Ibans, SearchForRegex(document, _settings.RegExes.IBAN, ""));
            StringListExtension.AddStringValues(invoiceValues.Names, SearchForRegex(document, _settings.RegExes.Name, ""));
            StringListExtension.AddStringValues(invoiceValues.Streets, SearchForRegex(document, _settings.RegExes.Strasse, ""));
            StringListExtension.AddStringValues(invoiceValues.UstIds, SearchForRegex(document, _settings.RegExes.SteuerID, ""));
            StringListExtension.AddStringValues(invoiceValues.SteuerNrs, SearchForRegex(document, _settings.RegExes.SteuerNr, ""));
            StringListExtension.AddStringValues(invoiceValues.Mails, SearchForRegex(document, _settings.RegExes.Mail, ""));
            StringListExtension.AddStringValues(invoiceValues.Websites, SearchForRegex(document, _settings.RegExes.Website, ""));
            return invoiceValues;
        }

        /// <summary>
        /// Finds every match of regexSearch, optionally inside searchOnlyInThisRect. pageNumber 0,
        /// or one past the last page, searches all pages, so 5 on a three-page document searches
        /// all three. With an empty regexValue each whole match becomes one IValue. Otherwise each
        /// match is searched again for regexValue inside its own rectangle, and only the first hit
        /// is kept, so one match yields at most one value.
        /// </summary>
        private List<IValue> SearchForRegex(Document document, string regexSearch, string regexValue, int pageNumber = 0, Aspose.Pdf.Rectangle searchOnlyInThisRect = null)
        {
            Logger.Debug(string.Format("SearchForRegEx: {0} Value-RegEx:{1}", regexSearch, regexValue));
            List<IValue> values = new List<IValue>();
            try
            {
                // The pattern is treated as a regular expression because the TextSearchOptions set
                // below pass true.
                Aspose.Pdf.Text.TextFragmentAbsorber textFragmentAbsorber = new Aspose.Pdf.Text.TextFragmentAbsorber(regexSearch);
                textFragmentAbsorber.ExtractionOptions = new Aspose.Pdf.Text.TextExtractionOptions(Aspose.Pdf.Text.TextExtractionOptions.TextFormattingMode.Pure);
                if (searchOnlyInThisRect != null)
                {
                    // Only text inside the given rectangle can match.
                    textFragmentAbsorber.TextSearchOptions = new Aspose.Pdf.Text.TextSearchOptions(searchOnlyInThisRect, true);
                    Logger.Debug(string.Format("Search only in ({0}/{1},{2}/{3})", searchOnlyInThisRect.URX, searchOnlyInThisRect.URY, searchOnlyInThisRect.LLX, searchOnlyInThisRect.LLY));
                }
                else
                {
                    textFragmentAbsorber.TextSearchOptions = new Aspose.Pdf.Text.TextSearchOptions(true);
                }
                if (pageNumber == 0 || pageNumber > document.Pages.Count)
                {
                    document.Pages.Accept(textFragmentAbsorber);
                }
                else
                {
                    document.Pages[pageNumber].Accept(textFragmentAbsorber);
                    Logger.Debug("Search only in page " + pageNumber);
                }
                Logger.Debug("Search for " + regexSearch);
                foreach (Aspose.Pdf.Text.TextFragment textFragment in textFragmentAbsorber.TextFragments)
                {
                    // No value pattern means the whole matched fragment is the value.
                    if (string.IsNullOrEmpty(regexValue))
                    {
                        Logger.Debug(string.Format("Found {0} at ({1}/{2},{3}/{4})", textFragment.Text, textFragment.Rectangle.URX, textFragment.Rectangle.URY, textFragment.Rectangle.LLX, textFragment.Rectangle.LLY));
                        IValue value = new IValue();
                        List<TextForMarkup> foundTexts = new List<TextForMarkup>();
                        TextForMarkup foundText = new TextForMarkup
                        {
                            fragment = textFragment
                        };
                        foundTexts.Add(foundText);
                        value.FoundTexts = foundTexts;
                        value.Page = textFragment.Page.Number;
                        value.Value = textFragment.Text;
                        values.Add(value);
                    }
                    else
                    {
                        Logger.Debug(string.Format("Searchword {0} found at ({1}/{2},{3}/{4})", regexSearch, textFragment.Rectangle.URX, textFragment.Rectangle.URY, textFragment.Rectangle.LLX, textFragment.Rectangle.LLY));
                        // The second pass is bound to the first match's rectangle on its own page,
                        // so the value must lie within the text that matched regexSearch.
                        Aspose.Pdf.Text.TextFragmentAbsorber textFragmentAbsorber2 = new Aspose.Pdf.Text.TextFragmentAbsorber(regexValue);
                        textFragmentAbsorber2.TextSearchOptions = new Aspose.Pdf.Text.TextSearchOptions(textFragment.Rectangle, true);
                        document.Pages[textFragment.Page.Number].Accept(textFragmentAbsorber2);
                        foreach (Aspose.Pdf.Text.TextFragment textFragment2 in textFragmentAbsorber2.TextFragments)
                        {
                            Logger.Debug("Found Text: " + textFragment2.Text);
                            IValue value = new IValue();
                            List<TextForMarkup> foundTexts = new List<TextForMarkup>();
                            TextForMarkup foundText = new TextForMarkup
                            {
                                fragment = textFragment2
                            };
                            foundTexts.Add(foundText);
                            value.FoundTexts = foundTexts;
                            value.Page = textFragment2.Page.Number;
                            value.Value = textFragment2.Text;
                            values.Add(value);
                            // Keeps only the first value found inside this match.
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logs with the method name and rethrows, so a failure reaches Parse's caller
                // instead of producing an empty list.
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
                throw ex;
            }
            return values;
        }

        /// <summary>
        /// For each match of regexLabel on any page, builds one rectangle per entry in directions,
        /// finds regexValue matches lying fully inside it, ranks them by nearness to the label and
        /// turns accepted ones into IValues. Results are grouped by label, then by direction in
        /// list order. Below level 2, at most one value is taken per label and direction. A
        /// direction is also dropped when its area holds text matching regexExkl, or, below the
        /// label, text that looks like another label.
        /// </summary>
        private List<IValue> SearchForRegExAround(Document document, int recognizerLevel, string regexLabel, string regexValue, List<SearchDirection> directions, bool spaceAllowed, string regexExkl = "")
        {
            List<IValue> invoiceValues = new List<IValue>();
            // Tolerance widens the rectangles in page units: level 0 or 3 gives 3, level 1 gives
            // 5, level 2 gives 10. Any other level leaves 0, so the rectangles hug the label's
            // edges exactly.
            int tolerance = 0;
            Logger.Debug(string.Format("Search for: {0} - Level: {1}", regexLabel, recognizerLevel));
            switch (recognizerLevel)
            {
                case 0:
                case 3:
                    tolerance = 3;
                    break;
                case 1:
                    tolerance = 5;
                    break;
                case 2:
                    tolerance = 10;
                    break;
            }
            try
            {
                Aspose.Pdf.Text.TextFragmentAbsorber textFragmentAbsorber = new Aspose.Pdf.Text.TextFragmentAbsorber(regexLabel);
                textFragmentAbsorber.TextSearchOptions = new Aspose.Pdf.Text.TextSearchOptions(true);
                textFragmentAbsorber.ExtractionOptions.FormattingMode = Aspose.Pdf.Text.TextExtractionOptions.TextFormattingMode.MemorySaving;
                document.Pages.Accept(textFragmentAbsorber);
                // Each label match is handled on its own page only, even when the document has
                // several pages.
                foreach (Aspose.Pdf.Text.TextFragment textFragmentLabel in textFragmentAbsorber.TextFragments)
                {
                    Logger.Debug(string.Format("Label {5}({0}) found at ({1}/{2} - {3}/{4})", regexLabel, textFragmentLabel.Rectangle.LLX, textFragmentLabel.Rectangle.LLY, textFragmentLabel.Rectangle.URX, textFragmentLabel.Rectangle.URY, textFragmentLabel.Text));
                    foreach (SearchDirection direction in directions)
                    {
                        Aspose.Pdf.Rectangle rectangle;
                        switch (direction)
                        {
                            case SearchDirection.right:
                                // Right: from the label's right edge to the page's right edge, in
                                // a band of the label's height plus tolerance; for a label at y
                                // 700 to 710 with tolerance 5, the band is y 695 to 715.
                                rectangle = new Aspose.Pdf.Rectangle(textFragmentLabel.Rectangle.URX, textFragmentLabel.Rectangle.LLY - (double)tolerance, textFragmentLabel.Page.Rect.URX, textFragmentLabel.Rectangle.URY + (double)tolerance, true);
                                break;
                            case SearchDirection.left:
                                // Left: the mirror image, from the page's left edge to the label's
                                // left edge, in the same band.
                                rectangle = new Aspose.Pdf.Rectangle(textFragmentLabel.Page.Rect.LLX, textFragmentLabel.Rectangle.LLY - (double)tolerance, textFragmentLabel.Rectangle.LLX, textFragmentLabel.Rectangle.URY + (double)tolerance, true);
                                break;
                            case SearchDirection.bottom:
                                // Below: from one label width left of the label to three widths
                                // right of it, and from three heights under its bottom edge up to
                                // that edge. For LLX 100, width 50, LLY 700, height 10 and
                                // tolerance 3, the rectangle is x 50 to 250, y 667 to 703.
                                rectangle = new Aspose.Pdf.Rectangle(textFragmentLabel.Rectangle.LLX - textFragmentLabel.Rectangle.Width, textFragmentLabel.Rectangle.LLY - textFragmentLabel.Rectangle.Height * 3.0 - (double)tolerance, textFragmentLabel.Rectangle.LLX + textFragmentLabel.Rectangle.Width * 3.0, textFragmentLabel.Rectangle.LLY + (double)tolerance, true);
                                break;
                            default:
                                // Fallback to the label's own rectangle for any value outside the
                                // three enum members.
                                rectangle = textFragmentLabel.Rectangle;
                                break;
                        }
                        Logger.Debug(string.Format("Search Rect: ({0}/{1}{2}/{3}) Direction: {4}", rectangle.LLX, rectangle.LLY, rectangle.URX, rectangle.URY, direction));
                        Aspose.Pdf.Text.TextFragmentAbsorber textFragmentAbsorber2 = new Aspose.Pdf.Text.TextFragmentAbsorber(regexValue);
                        textFragmentAbsorber2.TextSearchOptions = new Aspose.Pdf.Text.TextSearchOptions(rectangle, true);
                        textFragmentAbsorber2.ExtractionOptions.FormattingMode = Aspose.Pdf.Text.TextExtractionOptions.TextFormattingMode.MemorySaving;
                        document.Pages[textFragmentLabel.Page.Number].Accept(textFragmentAbsorber2);
                        // Aspose's TextFragmentCollection is indexed from 1, so the loop runs
                        // Count down to 1, and walking backwards keeps removals from shifting
                        // fragments not yet checked. Fragments that stick out over any edge are
                        // dropped, so partial overlaps do not count.
                        for (int i = textFragmentAbsorber2.TextFragments.Count; i > 0; i--)
                        {
                            Aspose.Pdf.Text.TextFragment textFragment = textFragmentAbsorber2.TextFragments[i];
                            if (textFragment.Rectangle.LLX < rectangle.LLX || textFragment.Rectangle.URX > rectangle.URX || textFragment.Rectangle.LLY < rectangle.LLY || textFragment.Rectangle.URY > rectangle.URY)
                            {
                                textFragmentAbsorber2.TextFragments.Remove(textFragment);
                            }
                        }
                        // No value fully inside this rectangle: try the next direction.
                        if (textFragmentAbsorber2.TextFragments.Count <= 0)
                        {
                            continue;
                        }
                        // An absorber without a pattern collects all text in the rectangle, used
                        // below to see what else lies between the label and a value.
                        Aspose.Pdf.Text.TextFragmentAbsorber textFragmentAbsorber3 = new Aspose.Pdf.Text.TextFragmentAbsorber();
                        textFragmentAbsorber3.TextSearchOptions = new Aspose.Pdf.Text.TextSearchOptions(rectangle);
                        document.Pages[textFragmentLabel.Page.Number].Accept(textFragmentAbsorber3);
                        List<Aspose.Pdf.Text.TextFragment> candidates = new List<Aspose.Pdf.Text.TextFragment>();
                        List<Aspose.Pdf.Text.TextFragment> textsInArea = new List<Aspose.Pdf.Text.TextFragment>();
                        // Each ordering puts the candidate nearest the label first, because below
                        // level 2 only the first accepted one is kept.
                        switch (direction)
                        {
                            case SearchDirection.right:
                                // Right: smallest X first, closest to the label's right edge; area
                                // texts run left to right, the top one first among equal X.
                                candidates = (from a in textFragmentAbsorber2.TextFragments
                                        where a != null
                                        orderby a.Position.XIndent
                                        select a).ToList();
                                textsInArea = (from a in textFragmentAbsorber3.TextFragments
                                         where a != null
                                         where !string.IsNullOrEmpty(a.Text.Trim())
                                         orderby a.Position.XIndent, a.Position.YIndent descending
                                         select a).ToList();
                                break;
                            case SearchDirection.left:
                                // Left: largest X first, because this area ends at the label's
                                // left edge.
                                candidates = (from a in textFragmentAbsorber2.TextFragments
                                        where a != null
                                        orderby a.Position.XIndent descending
                                        select a).ToList();
                                textsInArea = (from a in textFragmentAbsorber3.TextFragments
                                         where a != null
                                         where !string.IsNullOrEmpty(a.Text.Trim())
                                         orderby a.Position.XIndent descending, a.Position.YIndent descending
                                         select a).ToList();
                                break;
                            case SearchDirection.bottom:
                                // Below: the highest first, since y grows upward in PDF space. Y
                                // is rounded to two decimals so fragments on one baseline tie, and
                                // the tie goes to the smallest horizontal offset from the label's
                                // left edge.
                                candidates = (from a in textFragmentAbsorber2.TextFragments
                                        where a != null
                                        orderby System.Math.Round(a.Position.YIndent, 2) descending, System.Math.Abs(textFragmentLabel.Rectangle.LLX - a.Rectangle.LLX)
                                        select a).ToList();
                                // Area texts are ordered by horizontal offset truncated to whole
                                // units, then by top edge descending. textsInArea[0] is thus the
                                // topmost text aligned most closely with the label's left edge,
                                // and the checks below compare candidates with it.
                                textsInArea = (from a in textFragmentAbsorber3.TextFragments
                                         where a != null
                                         where !string.IsNullOrEmpty(a.Text.Trim())
                                         orderby ((int)System.Math.Abs(textFragmentLabel.Rectangle.LLX - a.Rectangle.LLX), 0), a.Rectangle.URY descending
                                         select a).ToList();
                                break;
                        }
                        Logger.Debug(string.Format("Found Fragments: {0} ", string.Join(" | ", candidates.Select((Aspose.Pdf.Text.TextFragment s) => s.Text))));
                        Logger.Debug(string.Format("Found Text between: {0} ", string.Join(" | ", textsInArea.Select((Aspose.Pdf.Text.TextFragment s) => s.Text))));
                        bool valueIsOnSamePosition = false;
                        // Any single area text matching the exclusion pattern marks the whole
                        // direction.
                        if (!string.IsNullOrEmpty(regexExkl))
                        {
                            foreach (Aspose.Pdf.Text.TextFragment item in textsInArea)
                            {
                                if (System.Text.RegularExpressions.Regex.Matches(item.Text, regexExkl).Count > 0)
                                {
                                    Logger.Debug(string.Format("Exclude {0} ({1})", item.Text, regexExkl));
                                    valueIsOnSamePosition = true;
                                    break;
                                }
                            }
                        }
                        // Below level 2 the marked direction is skipped entirely; at level 2 the
                        // exclusion is only logged.
                        if (valueIsOnSamePosition && recognizerLevel != 2)
                        {
                            continue;
                        }
                        foreach (Aspose.Pdf.Text.TextFragment candidate in candidates)
                        {
                            bool accepted = true;
                            // These checks apply only below the label, only below level 2, and
                            // only when the area holds text.
                            if (direction == SearchDirection.bottom && textsInArea.Count > 0 && recognizerLevel < 2)
                            {
                                string text = string.Join("", textsInArea.Select((Aspose.Pdf.Text.TextFragment s) => s.Text));
                                // A colon anywhere in the area's joined text rejects every
                                // candidate in this direction, since textsInArea is the same for
                                // all of them.
                                if (text.Contains(":"))
                                {
                                    accepted = false;
                                }
                                // Rejected if the aligned area text sits higher than the candidate
                                // (truncated Y), meaning other text lies between the label and the
                                // candidate: area text at Y 690 and a candidate at 680 fails. Also
                                // rejected if that text is on nearly the same line (within 5),
                                // starts at or left of the label's X, and is not a prefix of the
                                // candidate.
                                if ((int)textsInArea[0].Position.YIndent > (int)candidate.Position.YIndent)
                                {
                                    accepted = false;
                                }
                                else if (System.Math.Abs(textsInArea[0].Position.YIndent - candidate.Position.YIndent) < 5.0 && (int)textsInArea[0].Position.XIndent <= (int)textFragmentLabel.Position.XIndent && !candidate.Text.StartsWith(textsInArea[0].Text))
                                {
                                    accepted = false;
                                }
                                if (!accepted)
                                {
                                    Logger.Debug(string.Format("Value not ok: {0} ({1})", candidate.Text, textsInArea[0].Text));
                                }
                            }
                            if (!accepted)
                            {
                                continue;
                            }
                            bool acceptTextWithSpaces = false;
                            // Regex.Match succeeds on a match anywhere in the string, so a partial
                            // hit is enough. If the value pattern matched only "12" while the area
                            // text reads "12 345", the test runs on "12345", and the trimmed area
                            // text "12 345" becomes the value with its spaces kept.
                            if (recognizerLevel > 0 && recognizerLevel != 3 && spaceAllowed && System.Text.RegularExpressions.Regex.Match(textsInArea[0].Text.Replace(" ", ""), regexValue).Success)
                            {
                                acceptTextWithSpaces = true;
                            }
                            if (acceptTextWithSpaces)
                            {
                                Logger.Debug("Found and accept Text with spaces: " + textsInArea[0].Text);
                                IValue value = new IValue();
                                List<TextForMarkup> foundTexts = new List<TextForMarkup>();
                                TextForMarkup foundText = new TextForMarkup { fragment = textsInArea[0] };
                                foundTexts.Add(foundText);
                                value.FoundTexts = foundTexts;
                                value.Page = textsInArea[0].Page.Number;
                                value.Value = textsInArea[0].Text.Trim();
                                invoiceValues.Add(value);
                            }
                            else
                            {
                                Logger.Debug("Found and accept Text: " + candidate.Text);
                                IValue value = new IValue();
                                List<TextForMarkup> foundTexts = new List<TextForMarkup>();
                                TextForMarkup foundText = new TextForMarkup { fragment = candidate };
                                foundTexts.Add(foundText);
                                value.FoundTexts = foundTexts;
                                value.Page = candidate.Page.Number;
                                value.Value = candidate.Text;
                                invoiceValues.Add(value);
                            }
                            // Below level 2, stop after the first accepted candidate; level 2
                            // keeps every candidate.
                            if (recognizerLevel < 2)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged and rethrown as in SearchForRegex, so Parse's caller sees the failure.
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
                throw ex;
            }
            return invoiceValues;
        }

        /// <summary>
        /// Detects tables page by page. For every cell fragment matching regexKeyword, the
        /// fragments of the next cell in the same row and of the cell below in the next row become
        /// values. Unlike the other search methods, errors are shown in a message box and logged,
        /// and the values gathered so far are returned instead of an exception.
        /// </summary>
        private List<IValue> SearchForRegexinTables(Document document, string regexKeyword)
        {
            List<IValue> invoiceValues = new List<IValue>();
            try
            {
                // Regular expressions are off for the absorber; keyword matching is done with
                // Regex on each fragment below.
                Aspose.Pdf.Text.TableAbsorber tableAbsorber = new Aspose.Pdf.Text.TableAbsorber(new Aspose.Pdf.Text.TextSearchOptions(false));
                tableAbsorber.UseFlowEngine = true;
                foreach (Aspose.Pdf.Page page in document.Pages)
                {
                    tableAbsorber.Visit(page);
                    foreach (Aspose.Pdf.Text.AbsorbedTable table in tableAbsorber.TableList)
                    {
                        for (int rowIndex = 0; rowIndex <= table.RowList.Count - 1; rowIndex++)
                        {
                            Aspose.Pdf.Text.AbsorbedRow row = table.RowList[rowIndex];
                            for (int colIndex = 0; colIndex <= row.CellList.Count - 1; colIndex++)
                            {
                                foreach (Aspose.Pdf.Text.TextFragment fragment in row.CellList[colIndex].TextFragments)
                                {
                                    if (System.Text.RegularExpressions.Regex.Matches(fragment.Text, regexKeyword).Count > 0)
                                    {
                                        // The right-hand neighbour is read only when the row has a
                                        // further cell.
                                        if (row.CellList.Count > colIndex + 1)
                                        {
                                            foreach (Aspose.Pdf.Text.TextFragment frag2 in row.CellList[colIndex + 1].TextFragments)
                                            {
                                                if (System.Text.RegularExpressions.Regex.Matches(fragment.Text, regexKeyword).Count > 0)
                                                {
                                                    IValue value = new IValue();
                                                    List<TextForMarkup> foundTexts = new List<TextForMarkup>();
                                                    TextForMarkup foundText = new TextForMarkup { fragment = frag2 };
                                                    foundTexts.Add(foundText);
                                                    value.FoundTexts = foundTexts;
                                                    value.Page = frag2.Page.Number;
                                                    value.Value = frag2.Text;
                                                    invoiceValues.Add(value);
                                                }
                                            }
                                        }
                                        // The cell below is taken at the same column index in the
                                        // following row.
                                        if (table.RowList.Count > rowIndex + 1)
                                        {
                                            foreach (Aspose.Pdf.Text.TextFragment frag3 in table.RowList[rowIndex + 1].CellList[colIndex].TextFragments)
                                            {
                                                if (System.Text.RegularExpressions.Regex.Matches(fragment.Text, regexKeyword).Count > 0)
                                                {
                                                    IValue value = new IValue();
                                                    List<TextForMarkup> foundTexts = new List<TextForMarkup>();
                                                    TextForMarkup foundText = new TextForMarkup { fragment = frag3 };
                                                    foundTexts.Add(foundText);
                                                    value.FoundTexts = foundTexts;
                                                    value.Page = frag3.Page.Number;
                                                    value.Value = frag3.Text;
                                                    invoiceValues.Add(value);
                                                }
                                            }
                                        }
                                        // After the first matching fragment in a cell, its
                                        // remaining fragments are skipped, so each cell
                                        // contributes its neighbours at most once.
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The failure is shown to the user here rather than rethrown.
                MessageBox.Show("Rechnung kann nicht nach regulären Ausdrücken durchsucht werden. " + ex.Message, "Rechnungsdaten laden", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return invoiceValues;
        }

        /// <summary>
        /// One NLog logger, named after the class, shared by all instances.
        /// </summary>
        private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Directions relative to a found label; Parse uses left only for the VAT rate.
        /// </summary>
        private enum SearchDirection
        {
            right = 0,
            bottom = 1,
            left = 2
        }
    }
}
