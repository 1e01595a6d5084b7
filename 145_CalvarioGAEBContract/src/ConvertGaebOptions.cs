/*
 * Carries the settings for one ConvertGaeb call as plain settable properties with no checks; unset
 * strings stay null and ExchangePhase stays zero.
 */
namespace Calvario.GAEB.Contract
{
    public class ConvertGaebOptions
    {
        public string InputFilePath { get; set; }
        public string OutputFilePath { get; set; }
        /// <summary>
        /// Left unset, this is FileFormat.None, whose value is 0.
        /// </summary>
        public FileFormat TargetFormat { get; set; }
        public bool ExcludeBranding { get; set; }
        public int ExchangePhase { get; set; }
        public string LastRebFileRowAddress { get; set; }
        public string ProjectDescription { get; set; }
        public string BidderName { get; set; }
        public string BidderZipCode { get; set; }
        public string ProgramName { get; set; }
        public string QuantityTakeoffsXml { get; set; }
    }
}
