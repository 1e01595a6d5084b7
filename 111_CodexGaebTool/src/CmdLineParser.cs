/*
 * Runs the CommandLine library's default parser over the stored arguments. Any failed parse,
 * including a help or version request, yields null, and the library prints its own message.
 */
using CommandLine;

namespace CodexGaebTool
{
    internal class CmdLineParser
    {
        private readonly string[] _commandLineArguments;

        public CmdLineParser(string[] commandLineArguments)
        {
            _commandLineArguments = commandLineArguments;
        }

        public CmdLineArgs ParseOptions()
        {
            return Parser.Default.ParseArguments<CmdLineArgs>(_commandLineArguments) is Parsed<CmdLineArgs> cmdLine
                ? cmdLine.Value
                : null;
        }
    }
}
