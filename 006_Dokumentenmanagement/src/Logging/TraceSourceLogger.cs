/*
 * Sends log entries to a System.Diagnostics TraceSource, named by the caller or DefaultSource by
 * default. Each entry passes its severity as both the event type and the numeric event ID.
 */
using System;
using System.Diagnostics;

namespace Dokumentenmanagement.Logging
{
    public class TraceSourceLogger : ILogger
    {
        private readonly TraceSource _traceSource;

        private const string DefaultTraceSourceName = "DefaultSource";

        public TraceSourceLogger()
            : this(DefaultTraceSourceName)
        {
        }

        public TraceSourceLogger(string traceSourceName)
        {
            // Null, empty or whitespace-only names are rejected before the source is created.
            if (string.IsNullOrWhiteSpace(traceSourceName))
                throw new ArgumentException("\"traceSourceName\" darf nicht NULL oder ein Leerraumzeichen sein.", "traceSourceName");

            _traceSource = new TraceSource(traceSourceName);
        }

        public void WriteEntry(string message, TraceEventType severity)
        {
            _traceSource.TraceEvent(severity, (int)severity, message);
        }
    }
}
