/*
 * An STLB reference: an optional version date, catalogue name, group, cost group, service area,
 * and a list of keys.
 */
using System;
using System.Collections.Generic;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class STLBReferenceDto
    {
        /// <summary>
        /// Nullable, so an absent date stays null instead of becoming DateTime.MinValue.
        /// </summary>
        public DateTime? VersionDate { get; set; }

        public string CatalogueName { get; set; }

        public string Group { get; set; }

        public string CostGroup { get; set; }

        public string ServiceArea { get; set; }

        public List<STLBKeyDto> Keys { get; set; }
    }
}
