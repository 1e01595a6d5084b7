/*
 * Link record that joins an address group to a main category by their GUIDs, with an optional sort
 * position.
 */
using System;

namespace Dokumentenmanagement.DB
{
    public class AdressgruppenHauptkategorien
    {
        public Int64 ID { get; set; }
        public string AdressgruppeGUID { get; set; }
        public string HauptkategorieGUID { get; set; }
        public int? Reihenfolge { get; set; }

    }
}
