/*
 * Process exit codes returned by Main: success is 1, and 0 marks an unhandled exception.
 */
namespace CodexGaebTool
{
    public class ExitCode
    {
        public const int UnexpectedError = 0;
        public const int CommandSuccess = 1;
        public const int CommandError = 2;

        public const int CmdLineError = 3;
        public const int LoggingError = 4;
    }
}
