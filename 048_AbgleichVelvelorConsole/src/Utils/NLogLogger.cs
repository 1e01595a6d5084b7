/*
 * Adapts the shared ILogger interface to an NLog logger looked up by name and maps each Severity
 * to an NLog level.
 */
using NLog;
using NLog.Targets;
using ILogger = AbgleichVelvelor.Shared.ILogger;
using Severity = AbgleichVelvelor.Shared.Severity;

namespace AbgleichVelvelor.Console.Utils;

internal class NLogLogger : ILogger
{
    private readonly NLog.Logger _logger;

    public NLogLogger(string name)
    {
        _logger = LogManager.GetLogger(name);
    }

    /// <summary>
    /// An empty message logs the exception alone rather than with blank text.
    /// </summary>
    public void Log(Exception ex, string message = "")
    {
        if (string.IsNullOrEmpty(message))
        {
            _logger.Error(ex);
        }
        else
        {
            _logger.Error(ex, message);
        }
    }

    public void Log(string message, Severity severity)
    {
        switch (severity)
        {
            case Severity.Debug: _logger.Debug(message); break;
            case Severity.Info: _logger.Info(message); break;
            case Severity.Warn: _logger.Warn(message); break;
            // Critical maps to NLog's Error level, and any unlisted value is logged as Info.
            case Severity.Critical: _logger.Error(message); break;
            default: _logger.Info(message); break;
        }
    }
}
