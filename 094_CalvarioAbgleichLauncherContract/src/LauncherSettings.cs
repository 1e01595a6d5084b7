/*
 * Mutable settings holder with strings, one integer and four boolean flags; every property is a
 * public auto-property with no checks beyond its type.
 */
namespace Calvario.AbgleichLauncher.Contract
{
    public class LauncherSettings
    {
        /// <summary>
        /// No initializers are declared, so unset strings stay null, FirmenNr stays 0 and the flags
        /// stay false.
        /// </summary>
        public string CalvarioKundenNr { get; set; }
        public int FirmenNr { get; set; }
        public string SqlServer { get; set; }
        public string SqlUser { get; set; }
        public string SqlPassword { get; set; }
        public string VelvelorServerPath { get; set; }
        public string DokuPath { get; set; }
        public bool ShowConsole { get; set; }
        public bool PerformDbUpdate { get; set; }
        public bool PerformAbgleich { get; set; }
        public bool PerformWebSync { get; set; }
    }
}
