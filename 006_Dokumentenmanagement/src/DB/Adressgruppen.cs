/*
 * Plain data record for an address group row, with its GUID, singular and plural labels, a Codex
 * ID and two display flags.
 */
using System;

namespace Dokumentenmanagement.DB
{
    public class Adressgruppen
    {
        public Int64 ID { get; set; }
        public string AdressgruppeGUID { get; set; }
        public string Bezeichnung { get; set; }
        public string BezeichnungPlural { get; set; }
        public string CodexID { get; set; }
        public bool AuftraegeAnzeigen { get; set; }
        public bool VorlagenAnzeigen { get; set; }

    }
}
