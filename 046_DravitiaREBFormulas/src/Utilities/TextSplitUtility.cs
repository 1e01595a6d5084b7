/*
 * Breaks text into lines of at most a given length, first at its own line breaks and then at
 * spaces, cutting words only when no space fits.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace Dravitia.REB.Formulas.Utilities
{
    public static class TextSplitUtility
    {
        /// <summary>
        /// This is an iterator, so the maxLength check and the splitting run when the result is
        /// enumerated, not at the call. A null string yields nothing, and empty lines are kept as
        /// empty strings.
        /// </summary>
        public static IEnumerable<string> SplitIntoLenght(this string stringToSplit, int maxLength)
        {
            if (maxLength <= 0)
            {
                throw new ArgumentException("maxLength must be bigger than zero", nameof(maxLength));
            }

            if (stringToSplit != null)
            {
                var lines = Regex.Split(stringToSplit, "\r\n?|\n");
                foreach (var line in lines)
                {
                    if (line.Length <= maxLength)
                    {
                        yield return line.Trim();
                    }
                    else
                    {
                        string currentStringToOperateOn = line;
                        while (currentStringToOperateOn.Length > maxLength)
                        {
                            // Find the last space within the maximum length
                            int lastSpace = 0;
                            // A space at index 0 leaves lastSpace at 0, so it counts as no space
                            // and falls through to a hard cut.
                            for (int i = 0; i < maxLength && i < currentStringToOperateOn.Length; i++)
                            {
                                if (currentStringToOperateOn[i] == ' ')
                                {
                                    lastSpace = i;
                                }
                            }

                            if (lastSpace > 0)
                            {
                                // For example, with maxLength 5, "abc def ghi" breaks after the
                                // space at index 3 into "abc", then "def", then "ghi" once the
                                // rest fits.
                                yield return currentStringToOperateOn.Substring(0, lastSpace + 1).Trim();

                                currentStringToOperateOn = currentStringToOperateOn.Substring(lastSpace + 1, currentStringToOperateOn.Length - (lastSpace + 1));
                            }
                            else
                            {
                                yield return currentStringToOperateOn.Substring(0, maxLength).Trim();

                                currentStringToOperateOn = currentStringToOperateOn.Substring(maxLength, currentStringToOperateOn.Length - maxLength);
                            }

                            // Once the remainder fits, it is yielded here and cleared, which also
                            // ends the while loop.
                            if (currentStringToOperateOn.Length <= maxLength)
                            {
                                yield return currentStringToOperateOn.Trim();
                                currentStringToOperateOn = String.Empty;
                            }
                        }
                    }
                }
            }
        }
    }
}
