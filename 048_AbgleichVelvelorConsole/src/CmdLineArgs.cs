/*
 * Holds the run options that Program fills by binding the whole configuration onto these
 * properties by name. That configuration is the command line plus the appsettings files. Strings
 * default to empty, FirmenNr to 0 and the flags to false, except UpdateUntrackedRows, which stays
 * true unless a source sets it.
 */
using System.Diagnostics.CodeAnalysis;

namespace AbgleichVelvelor.Console
{
    internal class CmdLineArgs
    {
        public string KundenNummer { get; set; } = "";

        public string SqlServer { get; set; } = "";

        public string SqlUser { get; set; } = "";

        public string SqlPassword { get; set; } = "";

        public int FirmenNr { get; set; }

        public string DokuPath { get; set; } = "";

        public string VelvelorServerPath { get; set; } = "";

        public string KennungServices { get; set; } = "";

        public string PasswordServices { get; set; } = "";

        public bool CloseConsoleOnError { get; set; }

        public bool PerformDbUpdate { get; set; }

        public bool PerformWebSync { get; set; }

        public bool PerformAbgleich { get; set; }

        public bool ClientChangeTracking { get; set; }

        public bool UpdateUntrackedRows { get; set; } = true;
    }
}
