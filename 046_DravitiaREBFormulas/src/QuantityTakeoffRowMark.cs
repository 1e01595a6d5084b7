namespace Dravitia.REB.Formulas
{
    /// <summary>
    /// These values map one-to-one onto the mark characters " ", *, H, Z, P and S, which both the
    /// reader and the writer switch over.
    /// </summary>
    public enum QuantityTakeoffRowMark
    {
        // Explanation from: Richtlinie - REB - REB 23.003 LV-Datenaustauschformat, 7.6.2 Format der Datensätze 11
        /*
         * " ": normale auszuführende Leistung / Menge (z. B. normales Massenermittlungsblatt).
         * "*": Texteinfügung (ohne Berechnung); wird in der Massenermittlung ohne Menge ausgewiesen.
         * "H": im Aushub-, Plan-GUK- oder Mauerquerschnittsblatt  anstelle einer Fläche (entspricht normaler Menge); wird in der Massenermittlung in der Spalte GUK und in der Spalte "Profilfläche" ausgewiesen.
         * "Z": Zeile mit Abmessungen bzw. Abzügen als Voraussetzung für eine vorangehende Menge, welche als Einzelsumme in Zeile 4 zur vorangehenden Leistung weitergegeben wird (normales Massenermittlungsblatt, bzw. im Ritterblatt kommt diese Leistung in der Spalte 8W vor); nicht auszuweisen in der Massenermittlung.
         * "P": Masse(n) seit letztem Positionsstart (Doppelstrichzeile) werden als eine Position in die Massenermittlung (mit notwendigem Positionstext) ausgewiesen, auch wenn  die Positionsnummer nicht wechselt (wird bei geschnittenen LVs verwendet).
         * "S”: wie „ “ im normalen Massenermittlungsblatt mit Schlussersatz; wird in der Massenermittlung ausgewiesen.
         */

        None = 0,
        TextRow = 1,
        TemporaryValue = 2,
        Subtotal = 3,
        PositionTotal = 4,
        Estimate = 5
    }
}
