namespace Dravitia.Common
{
    public static class StringExtensions
    {
        /// <summary>
        /// Cuts the text to at most maxLength characters; null stays null.
        /// </summary>
        public static string WithMaxLength(this string value, int maxLength)
        {
            return value == null || value.Length <= maxLength ? value : value.Substring(0, maxLength);
        }

        /// <summary>
        /// Replaces every line break by a space; null stays null.
        /// </summary>
        public static string WithoutLinebreaks(this string value)
        {
            return value?.Replace("\r\n", " ").Replace('\r', ' ').Replace('\n', ' ');
        }
    }
}
