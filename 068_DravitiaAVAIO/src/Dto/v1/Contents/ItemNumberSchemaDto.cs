/*
 * Describes an item number schema: its ordered tiers, the separator and filler strings, and how
 * levels that don't exist are skipped and filled.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class ItemNumberSchemaDto
    {
        /// <summary>
        /// The ReadOnly attribute is metadata only, and the public setter still accepts writes.
        /// </summary>
        [ReadOnly(true)]
        public int TotalLength { get; set; }

        public List<ItemNumberSchemaTierDto> Tiers { get; set; }

        public string Separator { get; set; }

        public string Filler { get; set; }

        public string Identifier { get; set; }

        public bool SkipNonExistingLevelsInPositionItemNumbers { get; set; }

        public string SkippedTiersFiller { get; set; }

        [ReadOnly(true)]
        public bool SchemaIsCorrectlyDefined { get; set; }
    }
}
