/*
 * Converts an item number schema between the ItemNumberSchema tier model and the nine-character
 * DA11 mask used in REB section headers, and supplies a default schema. ToDA11ItemNumberSchema
 * writes each tier as a run of one character, repeated for the tier's length. Group and Lot tiers
 * are written as a digit counting up from 1, Position tiers as 'P' and Index tiers as 'I'.
 * ReadDA11ItemNumberSchema reverses this by turning each run of equal mask characters into one
 * tier. The mask records no difference between Group and Lot, so a Lot tier reads back as a Group.
 */
using Dravitia.AVA.Contents;
using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace Dravitia.REB.Utilities
{
    public static class ItemNumberSchemaUtilities
    {
        /// <summary>
        /// Builds a nine-digit layout of two 2-digit groups, a 4-digit position and a 1-digit
        /// index; in DA11 form this is "1122PPPPI", which fills the mask exactly with no padding.
        /// </summary>
        public static ItemNumberSchema GetNewDefaultItemNumberSchema()
        {
            var itemNumberSchema = new ItemNumberSchema();
            itemNumberSchema.Tiers.Add(new ItemNumberSchemaTier(length: 2, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Group));
            itemNumberSchema.Tiers.Add(new ItemNumberSchemaTier(length: 2, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Group));
            itemNumberSchema.Tiers.Add(new ItemNumberSchemaTier(length: 4, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Position));
            itemNumberSchema.Tiers.Add(new ItemNumberSchemaTier(length: 1, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Index));

            return itemNumberSchema;
        }

        /// <summary>
        /// Converts this <see cref="ItemNumberSchema"/> instance to it's representation
        /// in DA11 item number schema. Can be used to write a REB file.
        /// </summary>
        /// <param name="itemNumberSchema">The ItemNumberSchema for this project to convert</param>
        /// <returns>A string containing the item number schema in DA11 format</returns>
        public static string ToDA11ItemNumberSchema(this ItemNumberSchema itemNumberSchema)
        {
            if (itemNumberSchema == null)
            {
                throw new ArgumentNullException(nameof(itemNumberSchema));
            }

            // Aggregate without a seed would throw on an empty sequence, so an empty schema
            // returns null here; the REB section header then writes nine spaces instead.
            if (!itemNumberSchema.Tiers.Any())
            {
                return null;
            }

            // The lambda below increments this captured counter, so Group and Lot tiers share one
            // numbering in tier order; Aggregate enumerates the Select exactly once, which keeps
            // the digits consistent.
            var groupsEncountered = 0;
            var itemNumberSchemaString = itemNumberSchema.Tiers
                                                            .Select(t =>
                                                            {
                                                                switch (t.TierType)
                                                                {
                                                                    case ItemNumberSchemaTierType.Index:
                                                                        {
                                                                            return new string('I', t.Length);
                                                                        }
                                                                    case ItemNumberSchemaTierType.Position:
                                                                        {
                                                                            return new string('P', t.Length);
                                                                        }
                                                                    case ItemNumberSchemaTierType.Group:
                                                                        {
                                                                            // Increment group counter by one, take a maximum of 4 into account
                                                                            if (groupsEncountered < 4)
                                                                            {
                                                                                ++groupsEncountered;
                                                                            }
                                                                            // Formats the counter and repeats its first
                                                                            // character for the tier length, e.g. the second
                                                                            // group of length 2 gives "22". From the fifth group
                                                                            // on, the counter stays at 4, so every later group
                                                                            // is also written as 4s.
                                                                            return new string(string.Format("{0}", groupsEncountered)[0], t.Length);
                                                                        }
                                                                    // Lots use the same counter as groups, so a Group
                                                                    // followed by a Lot is written as "1" then "2".
                                                                    case ItemNumberSchemaTierType.Lot:
                                                                        {
                                                                            // Increment group counter by one, take a maximum of 4 into account
                                                                            if (groupsEncountered < 4)
                                                                            {
                                                                                ++groupsEncountered;
                                                                            }
                                                                            return new string(string.Format("{0}", groupsEncountered)[0], t.Length);
                                                                        }
                                                                    default:
                                                                        // Any other tier type keeps its width in the mask
                                                                        // but is written as spaces.
                                                                        return new string(' ', t.Length);
                                                                }
                                                            })
                                                            .Aggregate((current, next) =>
                                                            {
                                                                return current + next;
                                                            });

            // The ItemNumberSchema must be filled with 9 characters
            itemNumberSchemaString = itemNumberSchemaString.PadRight(9, '0');
            // Cut to max. length
            itemNumberSchemaString = itemNumberSchemaString.WithMaxLength(9);

            return itemNumberSchemaString;
        }

        /// <summary>
        /// Reads a human readable DA11 item number schema, such as
        /// 23  1245P1PPPPP011 (tiers/positions/indices)
        /// and returns the pure item numer schema mask
        /// </summary>
        public static ItemNumberSchema ReadDA11ItemNumberSchema(string da11SchemaMask)
        {
            var schema = new ItemNumberSchema();

            // Null or blank input yields a schema with no tiers rather than null.
            if (string.IsNullOrWhiteSpace(da11SchemaMask))
            {
                return schema;
            }

            // Remove everything that is not an item number relevant character
            da11SchemaMask = Regex.Replace(da11SchemaMask, @"[^0-4pPiI]", string.Empty).ToUpperInvariant();

            // Input made only of filtered-out characters, such as "ab.-", is blank after the Regex
            // pass and also yields an empty schema.
            if (string.IsNullOrWhiteSpace(da11SchemaMask))
            {
                return schema;
            }

            // The regex and upper-casing leave no 'x', so the first relevant character never
            // matches this sentinel. As a result, Tiers.Last() below is reached only after a tier
            // has been added.
            const char invalidFormat = 'x';
            var lastFormat = invalidFormat;
            for (int currentCharIndex = 0; currentCharIndex < da11SchemaMask.Length; currentCharIndex++)
            {
                var currentChar = da11SchemaMask[currentCharIndex];
                // A character equal to the previous tier character lengthens that tier, so "PPPP"
                // becomes one Position tier of length 4.
                if (currentChar == lastFormat)
                {
                    schema.Tiers.Last().Length++;
                    continue;
                }

                // A '0' matches no case and leaves lastFormat unchanged, so the zeros that pad a
                // mask add no tiers.
                switch (currentChar)
                {
                    // Only the fact that a digit marks a group is kept, not its value. "11" gives
                    // one group of length 2, while "12" gives two groups of length 1.
                    case '1':
                    case '2':
                    case '3':
                    case '4':
                        {
                            // Tier
                            schema.Tiers.Add(new ItemNumberSchemaTier(length: 1, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Group));
                            lastFormat = currentChar;
                            break;
                        }
                    case 'P':
                        {
                            // Position segment
                            schema.Tiers.Add(new ItemNumberSchemaTier(length: 1, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Position));
                            lastFormat = currentChar;
                            break;
                        }
                    case 'I':
                        {
                            // Index segment
                            schema.Tiers.Add(new ItemNumberSchemaTier(length: 1, numberType: ItemNumberType.Numeric, tierType: ItemNumberSchemaTierType.Index));
                            lastFormat = currentChar;
                            break;
                        }
                }
            }


            // For example, "1122PPPPI" reads back as Group 2, Group 2, Position 4, Index 1, which
            // matches GetNewDefaultItemNumberSchema.
            return schema;
        }
    }
}
