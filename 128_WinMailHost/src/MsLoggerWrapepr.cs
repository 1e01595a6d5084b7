/*
 * Adapts an NLog logger to the Microsoft.Extensions.Logging ILogger interface. ToNLogLevel maps
 * the levels, IsEnabled asks NLog whether the mapped level is on, and Log formats the message with
 * the caller's formatter before handing it and the exception to NLog.
 */
using System;
using Microsoft.Extensions.Logging;

namespace WinMail.Host
{
    /// <summary>
    /// Hands the host's NLog logger to the MailImporter as a Microsoft.Extensions.Logging ILogger.
    /// </summary>
    public class MsLoggerWrapepr : ILogger
    {
        private readonly NLog.ILogger _logger;

        public MsLoggerWrapepr(NLog.ILogger logger)
        {
            _logger = logger;
        }

        /// <summary>
        /// Scopes are not supported and callers get null; a using statement over a null resource
        /// skips disposal, so such a block runs normally.
        /// </summary>
        public IDisposable BeginScope<TState>(TState state) => null;

        /// <summary>
        /// None is rejected before the mapping because ToNLogLevel would otherwise turn it, like
        /// Critical, into Fatal.
        /// </summary>
        public bool IsEnabled(LogLevel logLevel) => logLevel != LogLevel.None && _logger.IsEnabled(ToNLogLevel(logLevel));

        public void Log<TState>(LogLevel logLevel, EventId eventId, TState state, Exception exception, Func<TState, Exception, string> formatter)
        {
            if (IsEnabled(logLevel))
            {
                // The formatter only runs after IsEnabled passes, so a disabled level costs no
                // message formatting.
                _logger.Log(ToNLogLevel(logLevel), exception, formatter(state, exception));
            }
        }

        /// <summary>
        /// The default arm catches Critical and None, so both become Fatal.
        /// </summary>
        private static NLog.LogLevel ToNLogLevel(LogLevel logLevel) => logLevel switch
        {
            LogLevel.Trace => NLog.LogLevel.Trace,
            LogLevel.Debug => NLog.LogLevel.Debug,
            LogLevel.Information => NLog.LogLevel.Info,
            LogLevel.Warning => NLog.LogLevel.Warn,
            LogLevel.Error => NLog.LogLevel.Error,
            _ => NLog.LogLevel.Fatal,
        };
    }
}
