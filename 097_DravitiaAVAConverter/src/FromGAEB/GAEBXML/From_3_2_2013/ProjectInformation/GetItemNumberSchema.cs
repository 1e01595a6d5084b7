/*
 * Builds an item number schema with one tier per breakdown entry, in file order. Each tier takes
 * the entry's length, its number type and a tier type mapped from the entry type.
 */
using System.Collections.Generic;
using Dravitia.AVA.Contents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ProjectInformation
{
    /// <summary>
    /// Reads the item number schema from the breakdown (BoQBkdn) of a GAEB XML bill: one tier per level.
    /// </summary>
    public class GetItemNumberSchema
    {
        private readonly List<tgBoQBkdn> _breakdown;

        public GetItemNumberSchema(List<tgBoQBkdn> breakdown)
        {
            _breakdown = breakdown;
        }

        public ItemNumberSchema Get()
        {
            var schema = new ItemNumberSchema();
            // A null breakdown makes this loop throw.
            foreach (var level in _breakdown)
            {
                // Only Lot, Item and Index have their own tier type; every other breakdown type
                // becomes Group.
                var tierType = level.Type == tgBoQBkdnType.Lot ? ItemNumberSchemaTierType.Lot
                    : level.Type == tgBoQBkdnType.Item ? ItemNumberSchemaTierType.Position
                    : level.Type == tgBoQBkdnType.Index ? ItemNumberSchemaTierType.Index
                    : ItemNumberSchemaTierType.Group;
                // Only the exact string "No" means alphanumeric; null or any other value gives
                // numeric. For example, a Lot entry of length 2 with Num "No" yields tier (2,
                // Alphanumeric, Lot).
                var numberType = level.Num == "No" ? ItemNumberType.Alphanumeric : ItemNumberType.Numeric;
                schema.Tiers.Add(new ItemNumberSchemaTier(level.Length, numberType, tierType));
            }
            return schema;
        }
    }
}
