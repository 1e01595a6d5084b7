/*
 * Checks that each of the four required command-line values holds text that is not null, empty or
 * whitespace. It collects one message per missing value into a single Error string that starts
 * with "ERROR(S):".
 */
using System.Collections.Generic;
using System.Linq;

namespace WinMail.Host
{
    internal class CmdLineValidator
    {
        private readonly CmdLineArgs _cmdLineArgs;
        public string Error { get; set; }

        public CmdLineValidator(CmdLineArgs cmdLineArgs)
        {
            _cmdLineArgs = cmdLineArgs;
        }

        public bool ValidateParameters()
        {
            List<string> errors = new List<string>();

            if (string.IsNullOrWhiteSpace(_cmdLineArgs.DbServerName))
            {
                errors.Add("Required parameter 'DbServerName' is missing.");
            }

            if (string.IsNullOrWhiteSpace(_cmdLineArgs.DbUserName))
            {
                errors.Add("Required parameter 'DbUserName' is missing.");
            }

            if (string.IsNullOrWhiteSpace(_cmdLineArgs.DbPassword))
            {
                errors.Add("Required parameter 'DbPassword' is missing.");
            }

            if (string.IsNullOrWhiteSpace(_cmdLineArgs.VelvelorServerPath))
            {
                errors.Add("Required parameter 'VelvelorServerPath' is missing.");
            }

            if (errors.Count > 0)
            {
                Error = "ERROR(S):\n" + string.Join("\n", errors);
            }

            // Success is read from Error rather than from the list, and Error is never cleared, so
            // once it is set (by an earlier failed call or by a caller) every later call returns
            // false.
            return string.IsNullOrEmpty(Error);
        }
    }
}
