using Dravitia.REB.Formulas;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.ToAVA
{
    /// <summary>
    /// Splits the rows of one position into runs that are converted together: consecutive text
    /// rows, consecutive free formula rows, each single-line REB formula row, the rows of one
    /// multi-line REB formula (same number, up to its "=" ending), and each row without a formula.
    /// </summary>
    public static class REBRowGrouper
    {
        public static List<List<QuantityTakeoffRowBase>> GroupRowsByTypeAndFormula(List<QuantityTakeoffRowBase> rows)
        {
            var groups = new List<List<QuantityTakeoffRowBase>>();
            List<QuantityTakeoffRowBase> current = null;
            var currentIsOpen = false;
            foreach (var row in rows)
            {
                var previous = current?.Last();
                var continues = currentIsOpen && previous != null && BelongTogether(previous, row);
                if (!continues)
                {
                    current = new List<QuantityTakeoffRowBase>();
                    groups.Add(current);
                }
                current.Add(row);
                currentIsOpen = IsOpenAfter(row);
            }
            return groups;
        }

        private static bool BelongTogether(QuantityTakeoffRowBase previous, QuantityTakeoffRowBase row)
        {
            if (previous is TextRow || row is TextRow)
            {
                return previous is TextRow && row is TextRow;
            }
            var previousFormula = (previous as QuantityTakeoffRow)?.Formula;
            var formula = (row as QuantityTakeoffRow)?.Formula;
            if (previousFormula is FreeFormula || formula is FreeFormula)
            {
                return previousFormula is FreeFormula && formula is FreeFormula;
            }
            return previousFormula is REBFormula previousReb && formula is REBFormula reb
                   && previousReb.FormulaNumber == reb.FormulaNumber;
        }

        /// <summary>
        /// Whether a following row may join the run this row is in.
        /// </summary>
        private static bool IsOpenAfter(QuantityTakeoffRowBase row)
        {
            switch ((row as QuantityTakeoffRow)?.Formula)
            {
                case REBFormula rebFormula:
                    return !SingleLineREBFormulaConverter.IsSingleLineFormula(rebFormula)
                           && !MultiLineREBFormulaEndingReader.IsEndOfMultiLineFormula(rebFormula);
                case FreeFormula _:
                    return true;
                default:
                    return row is TextRow;
            }
        }
    }
}
