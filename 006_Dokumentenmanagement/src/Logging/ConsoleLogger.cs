/*
 * Logger whose WriteEntry discards every message and severity.
 */
using System.Diagnostics;

namespace Dokumentenmanagement.Logging
{
    public class ConsoleLogger : ILogger
    {
        public void WriteEntry(string message, TraceEventType severity)
        {
        }
    }
}
