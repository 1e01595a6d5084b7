/*
 * Defines what a data grid offers: adding, inserting, deleting and clearing rows, reading and
 * writing cells, and focus and selection.
 */
using Calvario.Velvelor.UI.Views.Contract.DataClasses;

namespace Calvario.Velvelor.UI.Views.Contract
{
    public interface IDataGrid
    {
        string CtlName { get; }
        bool EventsEnabled { get; set; }
        CellCoord FocusedCell { get; set; }
        int SelectedRow { get; set; }
        int RowsCount { get; }

        void AddRow();
        void InsertRow(int rowIndex);
        void DeleteRow(int rowIndex);
        void ClearRows();
        /// <summary>
        /// Cell access takes the row index first, then the column index, the same order as
        /// CellCoord's constructor.
        /// </summary>
        object GetCellValue(int rowIndex, int colIndex);
        void SetCellValue(int rowIndex, int colIndex, object value);
    }
}
