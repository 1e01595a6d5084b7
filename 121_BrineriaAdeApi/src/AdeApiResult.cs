using System;
using System.Collections.Generic;

namespace Brineria.Ade.Api
{
    /// <summary>
    /// Ergebnis eines Ade-Api-Aufrufs: Erfolg mit Ergebnis-Uri, oder Fehlercode mit Texten für Benutzer und Log
    /// </summary>
    public class AdeApiResult
    {
        public bool IsSuccess { get; set; }

        /// <summary>
        /// Uri des Ergebnisses (Startseite bzw. Download des Exports)
        /// </summary>
        public Uri ResultUri { get; set; }

        public int ErrorCode { get; set; }

        public string ErrorText { get; set; }

        public string DisplayMessage { get; set; }

        public string DisplayTitle { get; set; }

        public IEnumerable<string> DebugHints { get; set; }
    }
}
