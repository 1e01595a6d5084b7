/*
 * Maps single-letter Codex app codes to app names; several codes map to the same name, so the name
 * alone does not say which code was given.
 */
namespace Calvario.AppLicenseCheck.Contract
{
    public static class CodexAppCode
    {
        public const string DachApp = "D";
        public const string DokuApp = "O";
        public const string DokuAppAlt = "K";
        public const string PhotoApp = "F";
        public const string PhotoAppAlt = "P";
        public const string ZeitApp = "T";
        public const string ZeitAppAlt = "Z";
        public const string Arbeitszeit = "A";

        /// <summary>
        /// \brief Gibt den Namen einer Codex-App mit dem gegebenen Code zurück
        /// \param[in] appCode App-Code
        /// \return Name der Codex-App
        /// </summary>
        public static string GetAppName(string appCode)
        {
            // Matching is exact and case-sensitive, so "K" and "O" both give "DokuApp", while
            // lowercase "k", an unknown code or null reaches the empty-string return.
            switch(appCode)
            {
                case DachApp:
                    return "DachApp";

                case DokuAppAlt:
                case DokuApp:
                    return "DokuApp";

                case PhotoAppAlt:
                case PhotoApp:
                    return "PhotoApp";

                case ZeitAppAlt:
                case ZeitApp:
                    return "ZeitApp";

                case Arbeitszeit:
                    return "Arbeitszeit";
            }
            return "";
        }
    }
}
