using Calvario.GAEB.Contract;

namespace Calvario.GAEB.DataClasses
{
    /// <summary>
    /// Settings for one conversion run; the writer receives target format, exchange phase, program
    /// name, last row address and branding flag.
    /// </summary>
    internal class GaebFileConverterOptions
    {
        public string InputFilePath { get; set; }

        public string OutputFilePath { get; set; }

        public FileFormat TargetFormat { get; set; }

        public bool ExcludeBranding { get; set; }

        public int ExchangePhase { get; set; }

        public string LastRebFileRowAddress { get; set; }

        public string ProjectDescription { get; set; }

        public string BidderName { get; set; }

        public string BidderZipCode { get; set; }

        public string ProgramName { get; set; }
    }
}
