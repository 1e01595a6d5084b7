/*
 * Logging contract: write one message with a TraceEventType severity.
 */
using System.Diagnostics;

namespace Dokumentenmanagement.Logging {
    public interface ILogger {
        void WriteEntry(string message, TraceEventType severity);
    }
}
