using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using System;
using System.Text;

namespace Dravitia.REB.Writer
{
    /// <summary>
    /// Writes a REB csv row
    /// </summary>
    public class RowWriter
    {
        private readonly StringBuilder _stringBuilder;

        /// <summary>
        /// Writes a REB csv row
        /// </summary>
        public RowWriter(StringBuilder stringBuilder)
        {
            _stringBuilder = stringBuilder ?? throw new ArgumentNullException(nameof(stringBuilder));
        }

        /// <summary>
        /// Writes the specified row to the underlying StringBuilder
        /// </summary>
        /// <param name="row">Row to write</param>
        public void WriteRow(QuantityTakeoffRowBase row)
        {
            foreach (var singleSegment in RowSerializer.GetRowSegments(row))
            {
                // Segments are appended without separators, so the row's width comes from the
                // serializer.
                _stringBuilder.Append(singleSegment);
            }

            // Environment.NewLine depends on the platform, so line endings differ between Windows
            // and other systems.
            _stringBuilder.Append(Environment.NewLine);
        }
    }
}
