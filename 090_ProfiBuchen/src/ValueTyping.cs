/*
 * Merges text hits from a search into typed lists of distinct values, keeping each distinct value
 * once with every text fragment where it was found. Each AddValues overload parses the hit text
 * for its type and compares it with the entries already in the list. It then either attaches the
 * hit's first fragment to the matching entry or appends a new entry, and in both cases
 * AddFragments counts the hit in Precision. The value classes store raw text and re-parse it
 * through ValueFormatted on every access, and the comparisons use that. Errors are logged through
 * NLog and end the merge early instead of propagating.
 */
using Aspose.Pdf.Text;
using NLog;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace ProfiBuchen
{
    internal static class ValueExtensions
    {
        /// <summary>
        /// Matches case-insensitively on the raw text, keeping the first spelling seen; later
        /// variants only add fragments. Example: hits ABC and abc yield one entry with Precision 2.
        /// Every hit needs at least one FoundTexts element, otherwise indexing [0] throws and the
        /// remaining hits are skipped.
        /// </summary>
        internal static void AddValues(this List<StringValue> ValuePropertyList, List<IValue> searchResults)
        {
            try
            {
                bool found = false;

                foreach (var result in searchResults)
                {
                    found = false;

                    foreach (var value in ValuePropertyList)
                    {
                        if (value.Value.Equals(result.Value, StringComparison.OrdinalIgnoreCase))
                        {
                            AddFragments(value, result.FoundTexts[0]);

                            found = true;
                            break;
                        }
                    }

                    if (!found)
                    {
                        // A new entry takes its page from the first hit; matches found later on
                        // other pages do not change it.
                        StringValue item = new StringValue { Page = result.Page, Value = result.Value };
                        ValuePropertyList.Add(item);
                        AddFragments(item, result.FoundTexts[0]);
                    }
                }
            }
            catch (Exception ex)
            {
                NLog.LogManager.GetCurrentClassLogger().Error(ex, "AddValues");
            }
        }

        /// <summary>
        /// Normalises number text before comparing. With RemoveProz, everything from the first %
        /// onward is dropped, so "19 %" becomes "19". The trimmed text is written back into the
        /// caller's IValue objects.
        /// </summary>
        internal static void AddValues(this List<DoubleValue> ValuePropertyList, List<IValue> searchResults, bool RemoveProz = false)
        {
            try
            {
                foreach (var result in searchResults)
                {
                    bool found = false;
                    double parsedValue = 0;

                    if (RemoveProz == true)
                    {
                        if (result.Value.Contains('%'))
                        {
                            result.Value = result.Value.Substring(0, result.Value.IndexOf('%'));
                        }
                    }
                    result.Value = result.Value.Trim();
                    // The separator is taken to be the last non-digit character, found by scanning
                    // from the end. Example: 1.234,56 yields ',' and is parsed with the current
                    // culture; 1,234.56 yields '.' and is parsed invariantly with
                    // NumberStyles.Any, so the comma counts as a group separator; 1234 has no
                    // non-digit and uses the current culture.
                    char sepSign = ' ';
                    foreach (var aChar in result.Value.Reverse())
                    {
                        if (char.IsNumber(aChar) == false)
                        {
                            sepSign = aChar;
                            break;
                        }
                    }

                    bool TryParse = false;
                    if (sepSign == ',')
                    {
                        TryParse = double.TryParse(result.Value, out parsedValue);
                    }
                    else if (sepSign == '.')
                    {
                        TryParse = double.TryParse(result.Value, NumberStyles.Any, CultureInfo.InvariantCulture, out parsedValue);
                    }
                    else
                    {
                        TryParse = double.TryParse(result.Value, out parsedValue);
                    }

                    if (TryParse)
                    {
                        foreach (var value in ValuePropertyList)
                        {
                            // Both sides are compared at two decimals. The parsed hit is rounded
                            // through ToString("0.00") and parsed back in the current culture, and
                            // the stored entries already hold two-decimal text, so 7.5 and 7.50
                            // end up in the same entry.
                            if (value.ValueFormatted == double.Parse(parsedValue.ToString("0.00")))
                            {
                                AddFragments(value, result.FoundTexts[0]);

                                found = true;
                                break;
                            }
                        }

                        if (!found)
                        {
                            // The stored text is the rounded number in current-culture format, not
                            // the hit's original text, and DoubleValue.ValueFormatted reads it
                            // back with the same separator rule.
                            DoubleValue item = new DoubleValue { Page = result.Page, Value = parsedValue.ToString("0.00") };
                            ValuePropertyList.Add(item);
                            AddFragments(item, result.FoundTexts[0]);
                        }
                    }
                    else
                    {
                        LogManager.GetCurrentClassLogger().Debug(string.Format("Double-Wert kann nicht geparst werden: {0}", result.Value));
                    }
                }

            }
            catch (Exception ex)
            {
                NLog.LogManager.GetCurrentClassLogger().Error(ex, "AddValues");
            }
        }

        /// <summary>
        /// Parses with int.TryParse in the current culture, so text with decimals is only logged at
        /// debug level and skipped. A new entry keeps the original text, which
        /// IntValue.ValueFormatted parses again for later comparisons, so 007 and 7 merge into
        /// whichever came first.
        /// </summary>
        internal static void AddValues(this List<IntValue> ValuePropertyList, List<IValue> searchResults)
        {
            try
            {
                bool found = false;

                foreach (var result in searchResults)
                {
                    found = false;
                    int parsedValue = 0;

                    if (int.TryParse(result.Value, out parsedValue))
                    {
                        foreach (var value in ValuePropertyList)
                        {
                            if (value.ValueFormatted == parsedValue)
                            {
                                AddFragments(value, result.FoundTexts[0]);

                                found = true;
                                break;
                            }
                        }

                        if (!found)
                        {
                            IntValue item = new IntValue { Page = result.Page, Value = result.Value };
                            ValuePropertyList.Add(item);
                            AddFragments(item, result.FoundTexts[0]);
                        }
                    }
                    else
                    {
                        LogManager.GetCurrentClassLogger().Debug(string.Format("Integer-Wert kann nicht geparst werden: {0}", result.Value));
                    }
                }

            }
            catch (Exception ex)
            {
                NLog.LogManager.GetCurrentClassLogger().Error(ex, "AddValues");
            }
        }

        /// <summary>
        /// Compares parsed DateTime values, so two spellings of the same moment that the current
        /// culture accepts merge into the one seen first. Text that does not parse is only logged
        /// at debug level.
        /// </summary>
        internal static void AddValues(this List<DateValue> ValuePropertyList, List<IValue> searchResults)
        {
            try
            {
                bool found = false;

                foreach (var result in searchResults)
                {
                    found = false;
                    DateTime datValue = DateTime.Today;
                    if (DateTime.TryParse(result.Value, out datValue))
                    {
                        foreach (var value in ValuePropertyList)
                        {
                            // Each existing entry is re-parsed on every comparison; this holds
                            // because entries are added only after their text parsed successfully.
                            if (DateTime.Parse(value.Value) == datValue)
                            {
                                AddFragments(value, result.FoundTexts[0]);

                                found = true;
                                break;
                            }
                        }

                        if (!found)
                        {
                            DateValue item = new DateValue { Page = result.Page, Value = result.Value };
                            ValuePropertyList.Add(item);
                            AddFragments(item, result.FoundTexts[0]);
                        }
                    }
                    else
                    {
                        LogManager.GetCurrentClassLogger().Debug(string.Format("Datumswert kann nicht geparst werden: {0}", result.Value));
                    }
                }
            }
            catch (Exception ex)
            {
                NLog.LogManager.GetCurrentClassLogger().Error(ex, "AddValues");
            }
        }

        /// <summary>
        /// Attaches one fragment to a value and creates the list on first use. TextForMarkup does
        /// not override Equals, so Contains compares references and skips only the very same
        /// object. Precision rises by one on every call, even when the fragment was already there,
        /// so it counts hits rather than distinct fragments.
        /// </summary>
        private static void AddFragments(IValue existingValue, TextForMarkup foundText)
        {
            try
            {
                if (existingValue.FoundTexts == null)
                {
                    existingValue.FoundTexts = new List<TextForMarkup>();
                }

                if (!existingValue.FoundTexts.Contains(foundText))
                {
                    existingValue.FoundTexts.Add(foundText);
                }

                existingValue.Precision = existingValue.Precision + 1;
            }
            catch (Exception ex)
            {
                NLog.LogManager.GetCurrentClassLogger().Error(ex, "AddFragments");
            }
        }
    }

    internal static class StringListExtension
    {
        /// <summary>
        /// Case-insensitive merge into a plain string list, without fragments or counts. The first
        /// spelling wins, and a Value repeated within searchResults is still added only once.
        /// </summary>
        internal static void AddStringValues(this List<string> ValuePropertyList, List<IValue> searchResults)
        {
            try
            {
                foreach (var result in searchResults)
                {
                    bool found = false;
                    if (ValuePropertyList.Count > 0)
                    {
                        foreach (var value in ValuePropertyList)
                        {
                            if (value.Equals(result.Value, StringComparison.OrdinalIgnoreCase))
                            {
                                found = true;
                                break;
                            }
                        }
                    }

                    if (!found)
                    {
                        ValuePropertyList.Add(result.Value);
                    }
                }
            }
            catch (Exception ex)
            {
                NLog.LogManager.GetCurrentClassLogger().Error(ex, "AddStringValues");
            }
        }
    }

    /// <summary>
    /// Pairs a found Aspose.Pdf text fragment with a segment number, which is -1 until set.
    /// </summary>
    class TextForMarkup
    {
        internal int SegmentNr { get; set; } = -1;
        internal TextFragment fragment { get; set; }
    }

    /// <summary>
    /// Shared base for the typed values: Value holds the text, Page the page of the first hit,
    /// FoundTexts the collected fragments, and Precision the hit count kept by AddFragments.
    /// </summary>
    class IValue
    {
        internal double Precision { get; set; }
        internal int Page { get; set; }
        internal string Value { get; set; }
        internal List<TextForMarkup> FoundTexts { get; set; }
    }

    class StringValue : IValue
    {
        /// <summary>
        /// Returns the stored text unchanged, so string entries compare on their raw text.
        /// </summary>
        internal string ValueFormatted
        {
            get
            {
                return this.Value;
            }
        }
    }

    class DoubleValue : IValue
    {
        /// <summary>
        /// Re-parses Value with the same last-non-digit separator rule as the double AddValues
        /// overload. It throws if Value is not numeric, which entries added by AddValues avoid.
        /// </summary>
        internal double ValueFormatted
        {
            get
            {
                char sepSign = ' ';
                foreach (var aChar in this.Value.Reverse())
                {
                    if (char.IsNumber(aChar) == false)
                    {
                        sepSign = aChar;
                        break;
                    }
                }

                if (sepSign == ',')
                {
                    return double.Parse(this.Value);
                }
                else if (sepSign == '.')
                {
                    return double.Parse(this.Value, CultureInfo.InvariantCulture);
                }
                return double.Parse(this.Value);
            }
        }
    }

    class IntValue : IValue
    {
        internal int ValueFormatted
        {
            get
            {
                // Runs int.Parse on every access and throws if Value is not an integer.
                return int.Parse(this.Value);
            }
        }
    }

    class DateValue : IValue
    {
        internal DateTime ValueFormatted
        {
            get
            {
                // Parses with the current culture on every access, so the result depends on the
                // culture active when it is read.
                return DateTime.Parse(this.Value);
            }
        }
    }
}
