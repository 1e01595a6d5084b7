/*
 * Accepts an optional minus sign and digits, with whitespace allowed around either, such as " - 42
 * ".
 */
using System.Text.RegularExpressions;

namespace Dravitia.AVA.Converter.ToGAEB.GAEBXML
{
    public static class TextAdditionStandardsReferenceValuesValidator
    {
        public static bool IsValidIntegerValue(this string value)
        {
            // Whitespace between digits fails the match.
            var formatRegex = @"^\s*-?\s*[0-9]+\s*$";
            return Regex.IsMatch(value, formatRegex);
        }
    }
}
