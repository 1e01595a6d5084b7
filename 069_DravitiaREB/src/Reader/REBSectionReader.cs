using System;
using Dravitia.REB.Utilities;

namespace Dravitia.REB.Reader
{
    /// <summary>
    /// Parses the fixed-width 00 header line that starts a calculation section.
    /// </summary>
    public static class REBSectionReader
    {
        /// <summary>
        /// Reads a <see cref="CalculationSection"/> from a given .reb line which
        /// is a calculation start.
        /// </summary>
        public static CalculationSection ReadCalculationSectionBeginning(string rebLine, out REBFileVersion rebFileVersion)
        {
            if (rebLine?.Length != 80)
            {
                throw new ArgumentException("Line must be 80 characters long", nameof(rebLine));
            }
            if (rebLine.Substring(0, 2) != "00")
            {
                throw new ArgumentException("Line must be of line type 00", nameof(rebLine));
            }

            // Columns 16 to 19 hold the version marker; anything other than "2009" is read as 1979
            // format.
            var testString = rebLine.Substring(16, 4);
            rebFileVersion = testString == "2009" ? REBFileVersion.Reb2009 : REBFileVersion.Reb1979;

            var section = new CalculationSection();

            // Columns 2 to 9 hold the contract identifier, 20 to 70 the title, and 71 to 79 the DA
            // 11 schema data.
            var contractIdentifier = rebLine.Substring(2, 8);
            // Assign it only if reading it was successful
            if (!string.IsNullOrWhiteSpace(contractIdentifier))
            {
                section.ContractIdentifier = contractIdentifier.Trim();
            }

            var title = rebLine.Substring(20, 51);
            // Assign it only if reading it was successful
            if (!string.IsNullOrWhiteSpace(title))
            {
                section.Title = title.Trim();
            }

            // Try reading the DA 11 data
            var da11String = rebLine.Substring(71, 9);
            section.ItemNumberSchema = ItemNumberSchemaUtilities.ReadDA11ItemNumberSchema(da11String);

            return section;
        }
    }
}
