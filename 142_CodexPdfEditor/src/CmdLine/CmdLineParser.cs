/*
 * Builds a System.CommandLine root command with one option per CmdLineArgs property, runs it on
 * the given arguments, and returns what the handler captured.
 */
using System.CommandLine;
using System.CommandLine.Invocation;

namespace CodexPdfEditor.CmdLine
{
    public class CmdLineParser
    {
        public static CmdLineArgs ParseCmdLine(string[] args)
        {
            var rootCommand = new RootCommand("");
            rootCommand.Add(new Option<string>(name: "DokumentGUID"));
            rootCommand.Add(new Option<string>(name: "InputFilePath"));
            rootCommand.Add(new Option<string>(name: "OutputFilePath"));
            rootCommand.Add(new Option<string>(name: "SqlServerName"));
            rootCommand.Add(new Option<string>(name: "SqlUserName"));
            rootCommand.Add(new Option<string>(name: "SqlPassword"));
            rootCommand.Add(new Option<string>(name: "UserName"));
            rootCommand.Add(new Option<string>(name: "AppName"));
            rootCommand.Add(new Option<int>(name: "UserId"));
			rootCommand.Add(new Option<string>(name: "DbPath"));
			rootCommand.Add(new Option<string>(name: "VelvelorServerPath"));

			// Stays null unless the handler runs, which does not happen when parsing reports
			// errors or help is requested, so callers can get null.
			CmdLineArgs cmdLineArgs = null;

			// The lambda parameters bind to the options by name, so their names must keep matching
			// the option names; the type list follows parameter order, and the framework supplies
			// IConsole.
			rootCommand.Handler = CommandHandler.Create<string, string, string, string, string, string, string, string, int,  string, string, IConsole>(
				(dokumentGUID, inputFilePath, outputFilePath, sqlServerName, sqlUserName, sqlPassword, userName, appName, userId, dbPath, velvelorServerPath, console) =>
				{
                    cmdLineArgs = new CmdLineArgs()
					{
						DokumentGUID = dokumentGUID,
						InputFilePath = inputFilePath,
						OutputFilePath = outputFilePath,
						SqlServerName = sqlServerName,
						SqlUserName = sqlUserName,
						SqlPassword = sqlPassword,
						UserName = userName,
						AppName = appName,
						UserId = userId,
						DbPath = dbPath,
						VelvelorServerPath = velvelorServerPath
                    };
                });

			// Invoke runs the handler before returning, so cmdLineArgs is set or still null on the
			// next line; the exit code is discarded.
			rootCommand.Invoke(args);

            return cmdLineArgs;
        }
	}
}
