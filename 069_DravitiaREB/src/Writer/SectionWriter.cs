/*
 * Writes one calculation section as REB text into a shared StringBuilder. The output is an
 * 80-character header record, the section's rows, and an 80-character end record. The rows are
 * written by the RowWriter passed in. They only fall between this header and ending if that
 * RowWriter appends to the same StringBuilder.
 */
using Dravitia.REB.Utilities;
using System;
using System.Text;

namespace Dravitia.REB.Writer
{
    /// <summary>
    /// Writes a <see cref="CalculationSection"/> to a StringBuilder
    /// </summary>
    public class SectionWriter
    {
        private readonly StringBuilder _stringBuilder;
        private readonly RowWriter _rowWriter;

        /// <summary>
        /// Writes a <see cref="CalculationSection"/> to a StringBuilder
        /// </summary>
        public SectionWriter(StringBuilder stringBuilder, RowWriter rowWriter)
        {
            _stringBuilder = stringBuilder ?? throw new ArgumentNullException(nameof(stringBuilder));
            _rowWriter = rowWriter ?? throw new ArgumentNullException(nameof(rowWriter));
        }

        /// <summary>
        /// Writes the specified section to the underlying StringBuilder
        /// </summary>
        public void WriteSection(CalculationSection section)
        {
            if (section == null)
            {
                throw new ArgumentNullException(nameof(section));
            }

            // The order is fixed: header, rows, ending. Readers of the output rely on the "00"
            // record opening a section and the "99" record closing it.
            WriteHeader(section);
            WriteRows(section);
            WriteEnding();
        }

        /// <summary>
        /// The header is 2 + 8 + 6 + 4 + 51 + 9 = 80 characters. The contract identifier and title
        /// are padded with spaces and cut to their widths, so a null or over-long value cannot
        /// shift the later fields.
        /// </summary>
        private void WriteHeader(CalculationSection section)
        {
            _stringBuilder.Append("00");
            _stringBuilder.Append((section.ContractIdentifier ?? string.Empty).PadRight(8, ' ').WithMaxLength(8));
            _stringBuilder.Append("23.003");
            _stringBuilder.Append("2009");
            _stringBuilder.Append((section.Title ?? string.Empty).PadRight(51, ' ').WithMaxLength(51));
            // Yields null both when the section has no schema and when the schema has no tiers.
            var itemNumberSchema = section.ItemNumberSchema?.ToDA11ItemNumberSchema();
            if (itemNumberSchema == null)
            {
                // Must be filled with 9 whitespaces,
                // if no custom 1th-4th tier item number schema is present
                itemNumberSchema = new string(' ', 9);
            }

            _stringBuilder.Append(itemNumberSchema);
            _stringBuilder.Append(Environment.NewLine);
        }

        private void WriteRows(CalculationSection section)
        {
            foreach (var row in section.Rows)
            {
                _rowWriter.WriteRow(row);
            }
        }

        /// <summary>
        /// The end record is "99" plus 78 spaces, so it has the same 80-character width as the
        /// header.
        /// </summary>
        private void WriteEnding()
        {
            _stringBuilder.Append("99");
            _stringBuilder.Append(new string(' ', 78));
            _stringBuilder.Append(Environment.NewLine);
        }
    }
}
