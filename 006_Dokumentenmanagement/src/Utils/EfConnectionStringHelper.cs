namespace Dokumentenmanagement.Utils
{
    public class EfConnectionStringHelper
    {
        public static string ExtractConnectionString(string efConnectionString)
        {
            // Quotes inside the quoted part stand doubled (a quoted password, for example).
            string pattern = @"provider connection string=""((?:[^""]|"""")*)""";
            // If the pattern is not found, Groups[1].Value is an empty string rather than an
            // exception.
            return System.Text.RegularExpressions.Regex.Match(efConnectionString, pattern).Groups[1].Value.Replace("\"\"", "\"");
        }
    }
}
