/*
 * Names, as plain strings, the grid events that can be reported through
 * ControlEventEventArgs.EventType.
 */
namespace Calvario.Velvelor.UI.Views.Contract.Consts
{

    public static class EventType
    {
        /// <summary>
        /// Each value equals its field name, so string comparisons match the constant exactly.
        /// </summary>
        public const string CellDataChanged = "CellDataChanged";
        public const string CellGotFocus = "CellGotFocus";
        public const string CellLostFocus = "CellLostFocus";
        public const string RowAdded = "RowAdded";
        public const string RowDeleted = "RowDeleted";
        public const string RowSelected = "RowSelected";
        public const string RowUnselected = "RowUnselected";
        public const string RowsCleared = "RowsCleared";
    }
}
