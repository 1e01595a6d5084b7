/*
 * Holds a mutable row and column position of one grid cell.
 */
namespace Calvario.Velvelor.UI.Views.Contract.DataClasses
{
    public class CellCoord
    {
        public int ColIndex { get; set; }
        public int RowIndex { get; set; }

        /// <summary>
        /// The default constructor gives row 0, column 0.
        /// </summary>
        public CellCoord() : this(0, 0){ }
        /// <summary>
        /// Takes the row first, then the column, the reverse of the property order.
        /// </summary>
        public CellCoord(int rowIndex, int colIndex)
        {
            RowIndex = rowIndex;
            ColIndex = colIndex;
        }
    }
}
