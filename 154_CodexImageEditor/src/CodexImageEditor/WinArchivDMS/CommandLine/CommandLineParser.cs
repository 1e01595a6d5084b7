/*
 * Turns the raw argument array into a CommandLineArgs object using System.CommandLine. Each option
 * is registered on a root command, and a handler bound to the same options copies the parsed
 * values into one shared CommandLineArgs instance. The instance is created before invocation and
 * returned afterwards, so its fields are filled only if the handler has run.
 */
using System.CommandLine;
using System.CommandLine.Invocation;

namespace CodexImageEditor.WinArchivDMS.CommandLine
{
    public static class CommandLineParser
    {
        public static CommandLineArgs Parse(string[] args)
        {
            // The option names have no prefix, so argument tokens have to match these names
            // exactly as written.
            var gUIDOption = new Option<string>("DokumentGUID");
            var sqlServerNameOption = new Option<string>("SqlServerName");
            var sqlUserNameOption = new Option<string>("SqlUserName");
            var sqlPwdOption = new Option<string>("SqlPassword");
            var appNameOption = new Option<string>("AppName");
            var userNameOption = new Option<string>("UserName");
            // Typed as int, so the parser converts the value and reports an error if it is not an
            // integer.
            var userIdOption = new Option<int>("UserId");

            var rootCommand = new RootCommand
            {
                gUIDOption,
                sqlServerNameOption,
                sqlUserNameOption,
                sqlPwdOption,
                appNameOption,
                userNameOption,
                userIdOption
            };

            // The handler lambda captures this instance. Any option that is not supplied keeps its
            // default: null for strings, 0 for UserId.
            CommandLineArgs cmdArgs = new CommandLineArgs();

            // The handler parameters are matched by position to the option list that follows, so
            // both lists must keep the same order.
            rootCommand.SetHandler(
                (
                    dokumentGUID,
                    sqlServer,
                    sqlUser,
                    sqlPwd,
                    appName,
                    userName,
                    userId
                ) =>
                {
                    cmdArgs.DokumentGUID = dokumentGUID;
                    cmdArgs.SqlServerName = sqlServer;
                    cmdArgs.SqlUserName = sqlUser;
                    cmdArgs.SqlPassword = sqlPwd;
                    cmdArgs.AppName = appName;
                    cmdArgs.UserName = userName;
                    cmdArgs.UserId = userId;
                },
                gUIDOption,
                sqlServerNameOption,
                sqlUserNameOption,
                sqlPwdOption,
                appNameOption,
                userNameOption,
                userIdOption
            );

            // Invocation parses the arguments and runs the handler only when parsing succeeds. On
            // a parse error the handler is skipped and cmdArgs keeps its defaults.
            rootCommand.InvokeAsync(args);

            return cmdArgs;
        }
    }
}
