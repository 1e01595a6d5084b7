/*
 * One tier of an item number schema, giving its length, number type, tier kind, increment and
 * name, plus a lot flag marked read-only.
 */
using System.ComponentModel;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class ItemNumberSchemaTierDto
    {
        public int Length { get; set; }

        public ItemNumberTypeDto Type { get; set; }

        public ItemNumberSchemaTierTypeDto TierType { get; set; }

        [ReadOnly(true)]
        public bool IsLot { get; set; }

        public int Increment { get; set; }

        public string TierName { get; set; }
    }
}
