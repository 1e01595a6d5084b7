using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Calvario.ErrorHandling
{
    /// <summary>
    /// German error report of an exception, laid out as Common.VB.Classes.ErrorHelper does: the messages of the exception
    /// and its inner exceptions, their sources, then the stack traces (innermost first; the last 15 lines when limited).
    /// </summary>
    public static class ErrorHelper
    {
        public static string GetErrMsg(Exception ex, bool limitMsg)
        {
            var exceptions = new List<Exception>();
            for (var e = ex; e != null; e = e.InnerException) exceptions.Add(e);

            var messages = exceptions.Select((e, i) =>
            {
                var msg = e.GetType().Name + (i > 0 ? " (Inner Exception)" : "") + "\r\n" + e.Message;
                var fileName = (e as FileNotFoundException)?.FileName ?? (e as FileLoadException)?.FileName;
                return string.IsNullOrEmpty(fileName) ? msg : msg + "\r\nDateipfad: \r\n" + fileName;
            }).Distinct();

            var stackLines = string.Join("\r\n--- Ende der internen Ausnahmestapelüberwachung ---\r\n",
                    Enumerable.Reverse(exceptions).Select(e => e.StackTrace).Where(s => !string.IsNullOrEmpty(s)).Distinct())
                .Replace("\r\n", "\r").Replace("\n", "\r").Split('\r').ToList();
            if (limitMsg && stackLines.Count > 15)
            {
                stackLines = stackLines.Skip(stackLines.Count - 15).ToList();
                stackLines.Insert(0, "[...]");
            }

            return string.Join("\r\n\r\n", messages) + "\r\n\r\nDer Fehler ist an folgender Stelle aufgetaucht:\r\n" +
                   string.Join(", ", exceptions.Select(e => e.Source).Distinct()) + "\r\n\r\n" + string.Join("\r\n", stackLines);
        }

        /// <summary>The report up to its first blank line (the first message).</summary>
        public static string TruncateErrMsg(string errMsg)
        {
            if (string.IsNullOrEmpty(errMsg) || !errMsg.Contains("\r\n\r\n")) return errMsg;
            return errMsg.Substring(0, errMsg.IndexOf("\r\n\r\n", StringComparison.Ordinal));
        }
    }
}
