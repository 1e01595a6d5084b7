using CommandLine.Text;
using System.Collections.Generic;

namespace CodexGaebTool
{
    internal class CmdLineValidator
    {
        private readonly CmdLineArgs _cmdLineArgs;

        public string Error { get; set; }

        public CmdLineValidator(CmdLineArgs cmdLineArgs)
        {
            _cmdLineArgs = cmdLineArgs;
        }

        public bool ValidateOptions()
        {
            var errors = new List<string>();

            switch (_cmdLineArgs.Command)
            {
                // Example: --command=ConvertFile --input=a.x83 with nothing else gives two
                // messages, one for output and one for target. Target counts as missing while it
                // still holds its None default.
                case Command.ConvertFile:
                    if (string.IsNullOrWhiteSpace(_cmdLineArgs.InputFilePath))
                    {
                        errors.Add($"Required option 'input' is missing.");
                    }

                    if (string.IsNullOrWhiteSpace(_cmdLineArgs.OutputFilePath))
                    {
                        errors.Add($"Required option 'output' is missing.");
                    }

                    if (_cmdLineArgs.Target == Calvario.GAEB.Contract.FileFormat.None)
                    {
                        errors.Add($"Required option 'target' is missing.");
                    }
                    break;
                case Command.GetFirstRebFileRowAddress:
                    if (string.IsNullOrWhiteSpace(_cmdLineArgs.InputFilePath))
                    {
                        errors.Add($"Required option 'input' is missing.");
                    }
                    break;
                case Command.GetLastRebFileRowAddress:
                    if (string.IsNullOrWhiteSpace(_cmdLineArgs.InputFilePath))
                    {
                        errors.Add($"Required option 'input' is missing.");
                    }
                    break;
            }

            if (errors.Count > 0)
            {
                Error = $"{HeadingInfo.Default}\n{CopyrightInfo.Default}\n\nERROR(S):\n{string.Join("\n", errors)}";
            }

            // Success is read from Error rather than from the list. Error is not reset here, so a
            // value set earlier keeps the result false.
            return string.IsNullOrEmpty(Error);
        }
    }
}
