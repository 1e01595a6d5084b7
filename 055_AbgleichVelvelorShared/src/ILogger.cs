using System;

namespace AbgleichVelvelor.Shared
{
    public interface ILogger
    {
        /// <summary>
        /// The message defaults to empty when only the exception matters.
        /// </summary>
        void Log(Exception ex, string message = "");

        void Log(string message, Severity severity);
    }

    public enum Severity
    {
        Error,
        Warning,
        Important,
        Info,
        Security,
        Debug,
        Fine,

        // the names the callers use for the same levels
        Critical = Error,
        Warn = Warning,
        Information = Info
    }
}
