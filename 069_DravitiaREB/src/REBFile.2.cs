using System;
using System.Collections.Generic;

namespace Dravitia.REB
{
    /// <summary>
    /// Holds the parsed sections in file order; the last section receives rows read after its
    /// header line.
    /// </summary>
    public class REBFile
    {
        public REBFileVersion Version { get; set; }

        public List<CalculationSection> CalculationSections { get; } = new List<CalculationSection>();
    }
}
