/*
 * Exception whose message reports a target scope version and a higher one found. Its format string
 * puts the target version in slot {0} and the higher version in slot {1}.
 */
using System;

namespace AbgleichVelvelor.WebSyncClient.Exceptions
{
    [Serializable]
    internal class SetupVersionMismatchException : Exception
    {
        private const string Message = "Higher scope version detected. Please upgrade your application.\nTarget scope version: v{0}\nHigher scope version: v{1}";

        /// <summary>
        /// For example, arguments (3, 4) produce the lines "Target scope version: v3" and "Higher
        /// scope version: v4" after the leading sentence.
        /// </summary>
        public SetupVersionMismatchException(int targetSetupVersion, int higherSetupVersion) : base(string.Format(Message, targetSetupVersion, higherSetupVersion))
        {}

        public SetupVersionMismatchException()
        {
        }

        public SetupVersionMismatchException(string? message) : base(message)
        {
        }
    }
}
