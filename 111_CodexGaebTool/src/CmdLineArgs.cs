/*
 * Declares the options the CommandLine library fills from the process arguments, with each
 * property bound to one --name option, and turns the conversion-related subset into the options
 * object the GAEB service takes. The parser itself requires only Command. Which other options must
 * be present depends on the command, and CmdLineValidator checks that afterwards. LogFilePath,
 * WaitForUserKeyStroke and HideProgramHeader are read by Main itself and are not carried into the
 * conversion options.
 */
using CommandLine;
using Calvario.GAEB.Contract;

namespace CodexGaebTool
{
    internal class CmdLineArgs
    {
        /// <summary>
        /// Required, so leaving out --command makes parsing fail and ParseOptions return null. The
        /// value is converted to the Command enum, so one that matches no member also fails the
        /// parse.
        /// </summary>
        [Option(
            "command",
            Required = true,
            Separator = '=',
            HelpText = "The command to be executed. Values: ConvertFile, GetFirstRebFileRowAddress, GetLastRebFileRowAddress")]
        public Command Command { get; set; }

        /// <summary>
        /// The parser treats this as optional, but the validator demands it for every command.
        /// </summary>
        [Option(
            "input",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Relative or absolute path to a GAEB file")]
        public string InputFilePath { get; set; }

        /// <summary>
        /// The validator checks this only for ConvertFile.
        /// </summary>
        [Option(
            "output",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Relative or absolute path to the output file")]
        public string OutputFilePath { get; set; }

        /// <summary>
        /// Default None doubles as "not given": the validator rejects ConvertFile when Target is
        /// still None.
        /// </summary>
        [Option(
            "target",
            Required = false,
            Default = FileFormat.None,
            Separator = '=',
            HelpText = "The transformation target. Values: Gaeb90, Gaeb2000, GaebXml, RebDA11, RebX31 or Excel")]
        public FileFormat Target { get; set; }

        /// <summary>
        /// Passed unchanged into the conversion options, and no range check against the listed
        /// phases happens in this code. 0 is the value used when the option is absent.
        /// </summary>
        [Option(
            "exchangePhase",
            Required = false,
            Default = 0,
            Separator = '=',
            HelpText = "The targeted exchange phase. Values: 81, 82, 83, 84, 85, 86 or 0")]
        public int ExchangePhase { get; set; }

        [Option(
            "projectDescription",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Project description")]
        public string ProjectDescription { get; set; }

        [Option(
            "bidderName",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Bidder name")]
        public string BidderName { get; set; }

        [Option(
            "bidderZipCode",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Bidder zip code")]
        public string BidderZipCode { get; set; }

        [Option(
            "lastRebFileRowAddress",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Row address of last quantity takeoff of previous DA11/X31 export")]
        public string LastRebFileRowAddress { get; set; }

        /// <summary>
        /// A bool option acts as a switch: passing --excludeBranding sets it to true, and leaving
        /// it out keeps it false.
        /// </summary>
        [Option(
            "excludeBranding",
            Required = false,
            Default = false,
            HelpText = "Exclude branding comments in serialized GAEB files")]
        public bool ExcludeBranding { get; set; }

        [Option(
            "quantityTakeoffsXml",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Relative or absolute path to a XML file containing quantity takeoffs")]
        public string QuantityTakeoffsXml { get; set; }

        [Option(
            "log",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Relative or absolute path to a log file")]
        public string LogFilePath { get; set; }

        [Option(
            "programName",
            Required = false,
            Default = null,
            Separator = '=',
            HelpText = "Name of the calling program")]
        public string ProgramName { get; set; }

        /// <summary>
        /// Main also looks for this switch in the raw arguments, so it still takes effect when
        /// parsing fails and this object is never built.
        /// </summary>
        [Option(
            "waitForUserKeyStroke",
            Required = false,
            Default = false,
            HelpText = "Wait for closing the program until the user hits a key")]
        public bool WaitForUserKeyStroke { get; set; }

        [Option(
            "hideProgramHeader",
            Required = false,
            Default = false,
            HelpText = "Hide program information in first two lines")]
        public bool HideProgramHeader { get; set; }

        /// <summary>
        /// Copies values one to one, with no defaults or checks. The validator must run first, as
        /// Main does, for input, output and target to be set.
        /// </summary>
        public ConvertGaebOptions GetConvertGaebOptions()
        {
            return new ConvertGaebOptions
            {
                InputFilePath = this.InputFilePath,
                OutputFilePath = this.OutputFilePath,
                TargetFormat = this.Target,
                ExchangePhase = this.ExchangePhase,

                ProjectDescription = this.ProjectDescription,
                BidderName = this.BidderName,
                BidderZipCode = this.BidderZipCode,
                LastRebFileRowAddress = this.LastRebFileRowAddress,

                ExcludeBranding = this.ExcludeBranding,
                ProgramName = this.ProgramName,

                QuantityTakeoffsXml = this.QuantityTakeoffsXml,
            };
        }
    }
}
