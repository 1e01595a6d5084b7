/*
 * Adapts an NLog logger to ServiceWire's ILog so the pipe host's log output goes through NLog,
 * with each level forwarded to the NLog method of the same level.
 */
using ServiceWire;
using NLog;

namespace WinMail.Host
{
    public class ServiceWireNlogWrapper : ILog
    {
        private readonly NLog.ILogger _logger;

        public ServiceWireNlogWrapper(NLog.ILogger logger)
        {
            _logger = logger;
        }

        public void Debug(string formattedMessage, params object[] args)
        {
            // The format string and arguments are passed on unchanged, so NLog, not ServiceWire,
            // fills in placeholders such as {0}.
            _logger.Debug(formattedMessage, args);
        }

        public void Info(string formattedMessage, params object[] args)
        {
            _logger.Info(formattedMessage, args);
        }

        public void Warn(string formattedMessage, params object[] args)
        {
            _logger.Warn(formattedMessage, args);
        }

        public void Error(string formattedMessage, params object[] args)
        {
            _logger.Error(formattedMessage, args);
        }

        public void Fatal(string formattedMessage, params object[] args)
        {
            _logger.Fatal(formattedMessage, args);
        }
    }
}
