using Dravitia.REB.Formulas;
using System;
using System.Collections.Generic;

namespace Dravitia.REB
{
    /// <summary>
    /// A flat representation of a 23.003 REB file
    /// </summary>
    public class REBFile
    {
        /// <summary>
        /// New files default to the 2009 format version unless set otherwise.
        /// </summary>
        public REBFileVersion Version { get; set; } = REBFileVersion.Reb2009;

        /// <summary>
        /// Read-only reference: sections are added to this list, never replaced as a whole.
        /// </summary>
        public List<CalculationSection> CalculationSections { get; } = new List<CalculationSection>();
    }
}
