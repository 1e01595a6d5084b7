/*
 * Turns one Calculation into serialized quantity-determination rows. The description comes first
 * as text rows of at most 56 characters. For a valid calculation the formula follows as text rows,
 * then one quantity row holding the result. For an invalid calculation the formula is written as
 * text only. Every row takes its address from _lastAddress, so numbering carries on across calls
 * on the same instance. Because the method uses yield, each address is assigned only when the
 * result is enumerated.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using Dravitia.REB.Formulas.Utilities;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace Dravitia.AVA.Converter.ToGAEB.GAEBXML
{
    internal class QtyDetermRowSerializer
    {
        /// <summary>
        /// Address of the last row produced. Each new row is stamped with the next higher address
        /// and then stored back here.
        /// </summary>
        private RowAddress _lastAddress;

        public IEnumerable<string> SerializeCalculationsToQuantityDetermination(Calculation calculation)
        {
            // A null or whitespace-only description produces no text rows at all.
            if (!string.IsNullOrWhiteSpace(calculation.Description))
            {
                foreach (var textPart in TextSplitUtility
                                .SplitIntoLenght(calculation.Description, 56))
                {
                    var textRow = new TextRow
                    {
                        Address = _lastAddress = _lastAddress.GetNewNextHigher(false),
                        Text = textPart
                    };
                    yield return RowSerializer.SerializeRow(textRow);
                }
            }

            // A quantity row is written only when the calculation is valid and has a formula.
            if (calculation.Valid && !string.IsNullOrWhiteSpace(calculation.Formula))
            {
                foreach (var formulaPart in TextSplitUtility
                                .SplitIntoLenght(calculation.Formula, 56))
                {
                    var textRow = new TextRow
                    {
                        Address = _lastAddress = _lastAddress.GetNewNextHigher(false),
                        Text = formulaPart
                    };
                    yield return RowSerializer.SerializeRow(textRow);
                }
                // Builds the result row with the invariant culture, so a Result of 12.5 becomes
                // "12.5=" whatever the thread culture is.
                var qtyRow = new QuantityTakeoffRow
                {
                    Address = _lastAddress = _lastAddress.GetNewNextHigher(false),
                    Formula = new FreeFormula
                    {
                        Content = calculation.Result.ToString(CultureInfo.InvariantCulture) + "="
                    },
                    Mark = QuantityTakeoffRowMark.None
                };
                // Only descriptions of up to 9 characters go into the annotation. Longer ones
                // appear only in the text rows above.
                if (calculation.Description != null
                    && calculation.Description.Length <= 9)
                {
                    qtyRow.Annotation = calculation.Description;
                }
                yield return RowSerializer.SerializeRow(qtyRow);
            }
            else if (!string.IsNullOrWhiteSpace(calculation.Formula))
            {
                // An invalid calculation keeps its formula as plain text rows with no quantity
                // row, so no result is emitted.
                foreach (var formulaPart in TextSplitUtility
                                .SplitIntoLenght(calculation.Formula, 56))
                {
                    var textRow = new TextRow
                    {
                        Address = _lastAddress = _lastAddress.GetNewNextHigher(false),
                        Text = formulaPart
                    };
                    yield return RowSerializer.SerializeRow(textRow);
                }
            }
        }
    }
}
