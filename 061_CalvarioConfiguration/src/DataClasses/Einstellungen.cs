/*
 * One row of a settings table: a setting name with its text value per user id, plus a change stamp
 * and record number.
 */
using Calvario.Configuration.Contract;
using System;

namespace Calvario.Configuration.DataClasses
{
    internal class Einstellungen
    {
        public string Einstellung { get; set; }
        public DateTime? GeändertWann { get; set; }
        public string GeändertWer { get; set; }
        public int RecordNr { get; set; }
        public string UserID { get; set; }
        public string Wert { get; set; }
    }
}
