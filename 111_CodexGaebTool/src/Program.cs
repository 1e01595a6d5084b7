/*
 * Runs the command-line tool. Main parses and validates the arguments, optionally redirects all
 * console output into a log file, prints a header, and sends the chosen command to one of three
 * handlers. Each handler calls a new GaebService and prints either its result or the failure. Each
 * outcome maps to an ExitCode value, and any unhandled exception maps to UnexpectedError. A
 * finally block optionally waits for a key press and then closes the log writer.
 */
using System;
using System.IO;
using System.Linq;
using Calvario.GAEB;
using CommandLine.Text;

namespace CodexGaebTool
{
    public enum Command
    {
        ConvertFile,
        GetFirstRebFileRowAddress,
        GetLastRebFileRowAddress
    }

    public class Program
    {
        public static int Main(string[] args)
        {
            CmdLineArgs cmdLineArgs = null;
            StreamWriter streamWriter = null;

            try
            {
                var cmdLineParser = new CmdLineParser(args);
                cmdLineArgs = cmdLineParser.ParseOptions();
                // Null means the library rejected the arguments and has already printed its
                // message, so only the exit code remains.
                if (cmdLineArgs == null)
                {
                    return ExitCode.CmdLineError;
                }

                var cmdLineValidator = new CmdLineValidator(cmdLineArgs);
                if (!cmdLineValidator.ValidateOptions())
                {
                    // This is printed before any log redirection, so validation errors go to the
                    // real console.
                    Console.WriteLine(cmdLineValidator.Error);
                    return ExitCode.CmdLineError;
                }

                if (!string.IsNullOrEmpty(cmdLineArgs.LogFilePath))
                {
                    try
                    {
                        // FileMode.Create replaces an existing log. AutoFlush writes each line
                        // through at once, so the log holds everything printed up to a crash or a
                        // key wait.
                        var fileStream = new FileStream(cmdLineArgs.LogFilePath, FileMode.Create);
                        streamWriter = new StreamWriter(fileStream) { AutoFlush = true };
                        Console.SetOut(streamWriter);
                    }
                    catch (Exception ex)
                    {
                        Console.SetOut(Console.Out);
                        Console.WriteLine("Console output could not be redirected to log file:");
                        Console.WriteLine(cmdLineArgs.LogFilePath);
                        DisplayExceptionDetails(ex);
                        return ExitCode.LoggingError;
                    }
                }

                // This runs after the redirect, so with --log the header goes into the log file.
                if (!cmdLineArgs.HideProgramHeader)
                {
                    DisplayProgramHeader();
                }

                // The discard arm covers any value outside the three commands. Its null falls to
                // CommandError, because success.Equals(true) is false for null.
                bool? success = cmdLineArgs.Command switch
                {
                    Command.ConvertFile => ConvertGaeb(cmdLineArgs),
                    Command.GetFirstRebFileRowAddress => GetFirstRebFileRowAddress(cmdLineArgs),
                    Command.GetLastRebFileRowAddress => GetLastRebFileRowAddress(cmdLineArgs),
                    _ => null
                };

                return success.Equals(true)
                    ? ExitCode.CommandSuccess
                    : ExitCode.CommandError;
            }
            catch (Exception ex)
            {
                Console.WriteLine("An unexpected error occured");
                DisplayExceptionDetails(ex);
                return ExitCode.UnexpectedError;
            }
            finally
            {
                // The raw argument check matters when parsing failed and cmdLineArgs is null. With
                // a log file active, the prompt is written to the log rather than the screen,
                // while ReadKey still waits.
                if ((cmdLineArgs?.WaitForUserKeyStroke).GetValueOrDefault() ||
                    args.Any(x => string.Equals(x, "--waitForUserKeyStroke")))
                {
                    Console.WriteLine("Press any key to exit");
                    Console.ReadKey();
                }

                // Closed last so the prompt above still reaches the log. Closing the writer also
                // closes its file stream.
                streamWriter?.Close();
            }
        }

        private static void DisplayProgramHeader()
        {
            Console.WriteLine((string)HeadingInfo.Default);
            Console.WriteLine((string)CopyrightInfo.Default);
            Console.WriteLine();
        }

        private static void DisplayExceptionDetails(Exception ex)
        {
            // Exception.ToString includes the type, message, stack trace and inner exceptions.
            Console.Write(ex.ToString());
            Console.WriteLine();
        }

        private static bool ConvertGaeb(CmdLineArgs cmdLineArgs)
        {
            var gaebService = new GaebService();
            var convertGaebOptions = cmdLineArgs.GetConvertGaebOptions();
            var result = gaebService.ConvertGaeb(convertGaebOptions);
            // A non-null Error marks failure. Any exception thrown by the call instead reaches
            // Main's catch and yields UnexpectedError.
            if (result.Error != null)
            {
                Console.WriteLine("GAEB transformation failed");
                DisplayExceptionDetails(result.Error);
                return false;
            }

            Console.WriteLine("Finished GAEB transformation");
            return true;
        }

        private static bool GetFirstRebFileRowAddress(CmdLineArgs cmdLineArgs)
        {
            var gaebService = new GaebService();
            var result = gaebService.GetFirstRebFileRowAddress(cmdLineArgs.InputFilePath);
            if (result.Error != null)
            {
                Console.WriteLine("Getting first row address from REB file failed");
                DisplayExceptionDetails(result.Error);
                return false;
            }

            // Data is written on its own line, and into the log file when one is active.
            Console.WriteLine(result.Data);
            return true;
        }

        private static bool GetLastRebFileRowAddress(CmdLineArgs cmdLineArgs)
        {
            var gaebService = new GaebService();
            var result = gaebService.GetLastRebFileRowAddress(cmdLineArgs.InputFilePath);
            if (result.Error != null)
            {
                Console.WriteLine("Getting last row address from REB file failed");
                DisplayExceptionDetails(result.Error);
                return false;
            }

            Console.WriteLine(result.Data);
            return true;
        }
    }
}
