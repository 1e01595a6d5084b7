/*
 * Holds the string naming the data grid kind of control.
 */
namespace Calvario.Velvelor.UI.Views.Contract.Consts
{
    public static class ControlType
    {
        public const string DataGrid = "DataGrid";
    }
}
