// Rest of the partial class WpfApiControllerBase (not in the repository; written from its callers): how a call is
// written as a script call (name('a','b')), and the per-process values it keeps (the last error).
using System.Collections.Generic;

namespace Calvobex.GoogleMap.WpfController
{
    internal abstract partial class WpfApiControllerBase
    {
        private const string ScriptArgumentsStart = "(";
        private const string ScriptArgumentQuote = "'";
        private const string ScriptArgumentSeparator = ",";
        private const string ScriptArgumentsEnd = ")";
    }

    internal static class ScriptConstants
    {
        /// <summary>The page's answer for "no position".</summary>
        internal const string LatLngEmpty = "";
    }

    /// <summary>Values kept by key for the process (WpfApiControllerBase.GetLastError).</summary>
    internal static class SessionStateContainer<T>
    {
        private static readonly Dictionary<string, T> Values = new Dictionary<string, T>();

        internal static T GetValue(string key) { lock (Values) return Values.TryGetValue(key, out var value) ? value : default(T); }

        internal static void SetValue(string key, T value) { lock (Values) Values[key] = value; }
    }
}
