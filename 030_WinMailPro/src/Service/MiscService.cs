/*
 * Helpers for pulling a project number out of a mail subject: the public method applies the
 * delimiter regex and returns the captured number, and the others check substrings and digits.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace WinMailPro.Service
{
    public class MiscService
    {
        #region Public Functions

        /// <summary>
        /// Group 0 holds the whole match, so it matches the pattern again and is skipped. Groups of
        /// delimiters that took no part are empty and are skipped too. The first non-empty capture
        /// that does not match by itself is returned; otherwise the result is null.
        /// </summary>
        public string GetPrjIdFromMailSubject(string subject, string regExPattern)
        {
            Match match = Regex.Match(subject, regExPattern);
            if (match.Success)
            {
                foreach (Group group in match.Groups)
                {
                    Match m = Regex.Match(group.Value, regExPattern);
                    if (!m.Success && group.Value.Length > 0)
                    {
                        return group.Value;
                    }
                }
            }
            else
            {
                return null;
            }

            return null;
        }

        #endregion Public Functions

        #region Private Functions

        /// <summary>
        /// Example with "#": "Auftrag # 123 neu" loses the space after the delimiter and returns
        /// "#123". Returns null if the delimiter is missing, comes last, or no space follows.
        /// </summary>
        private string GetDetectionStringFromFilteredMailSubject(string subject, string delimiter)
        {
            var delimiter_position = subject.IndexOf(delimiter);
            if (delimiter_position < 0)
            {
                return null;
            }
            if (delimiter_position + 1 >= subject.Length)
            {
                return null;
            }
            if (subject.ElementAt(delimiter_position + 1) == ' ')
            {
                subject = subject.Remove(delimiter_position + 1, 1);
            }
            var sub_str = subject.Substring(delimiter_position);
            var end_of_number_pos = sub_str.IndexOf(" ");
            if (end_of_number_pos == -1)
            {
                return null;
            }

            sub_str = sub_str.Substring(0, end_of_number_pos);

            return sub_str;
        }

        /// <summary>
        /// char.IsDigit also accepts non-ASCII decimal digits; null or empty gives false.
        /// </summary>
        public static bool IsAllNumbers(string str)
        {
            if (string.IsNullOrEmpty(str))
                return false;
            foreach (char c in str)
            {
                if (!char.IsDigit(c))
                    return false;
            }
            return true;
        }

        #endregion Private Functions
    }
}
