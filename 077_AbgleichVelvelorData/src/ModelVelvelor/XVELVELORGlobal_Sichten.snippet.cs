/*
 * Entity for the XVELVELORGlobal_Sichten table, keyed by RecordNr. It holds a company number and
 * name, a set of nullable int fields with short names, creation and edit stamps, and an
 * AbgleichCloud flag.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class XVELVELORGlobal_Sichten
    {
        public int RecordNr { get; set; }
        public int? FirmenNr { get; set; }
        /// <summary>
        /// Limited to 50 characters by the mapping.
        /// </summary>
        public string Firmenname { get; set; }
        /// <summary>
        /// None of these int fields has any mapping configuration, so each is a nullable int
        /// column.
        /// </summary>
        public int? Firmen { get; set; }
        public int? SAdres { get; set; }
        public int? SArchi { get; set; }
        public int? SInter { get; set; }
        public int? SKunde { get; set; }
        public int? SLiefe { get; set; }
        public int? SArtik { get; set; }
        public int? SLeist { get; set; }
        public int? Projek { get; set; }
        public int? Repara { get; set; }
        public int? Nachka { get; set; }
        public int? Statis { get; set; }
        public int? Lagerd { get; set; }
        public int? Mitarb { get; set; }
        public int? Waren { get; set; }
        public string BearbeitetWer { get; set; }
        public DateTime? BearbeitetWann { get; set; }
        public string AngelegtWer { get; set; }
        public DateTime? AngelegtWann { get; set; }
        /// <summary>
        /// Left null on insert, it becomes false through the database default.
        /// </summary>
        public bool? AbgleichCloud { get; set; }
    }
}
