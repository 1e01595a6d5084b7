/*
 * Writes log messages to the console, colouring Critical red and Warn yellow, and restores the
 * previous foreground colour after each write. Plain messages are filtered against LogLevel.
 * Exception messages skip that check and are always written in red.
 */
using AbgleichVelvelor.Shared;

namespace AbgleichVelvelor.Console.Utils
{
    public class ConsoleLogger : ILogger
    {
        public Severity LogLevel { get; set; } = Severity.Info;

        public void Log(string message, Severity severity)
        {
            // The comparison uses Severity's numeric order, so which levels pass LogLevel depends
            // on how that enum is declared.
            if (severity <= LogLevel)
            {
                System.ConsoleColor originalColor = System.Console.ForegroundColor;
                switch (severity)
                {
                    case Severity.Critical:
                        System.Console.ForegroundColor = System.ConsoleColor.Red;
                        break;

                    case Severity.Warn:
                        System.Console.ForegroundColor = System.ConsoleColor.Yellow;
                        break;

                    case Severity.Info:
                    case Severity.Debug:
                        break;
                }
                System.Console.WriteLine(message);
                System.Console.ForegroundColor = originalColor;
            }
        }

        /// <summary>
        /// Puts the optional message, the exception message and the stack trace on separate lines
        /// and adds the full inner exception text when one exists.
        /// </summary>
        public void Log(System.Exception ex, string message = "")
        {
            string completeMessage = "";
            if (!string.IsNullOrEmpty(message))
            {
                completeMessage = message + System.Environment.NewLine;
            }
            completeMessage = completeMessage + ex.Message + System.Environment.NewLine + ex.StackTrace;
            if (ex.InnerException != null)
            {
                completeMessage = completeMessage + System.Environment.NewLine + ex.InnerException.ToString();
            }
            System.ConsoleColor originalColor = System.Console.ForegroundColor;
            System.Console.ForegroundColor = System.ConsoleColor.Red;
            System.Console.WriteLine(completeMessage);
            System.Console.ForegroundColor = originalColor;
        }
    }
}
