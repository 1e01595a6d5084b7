/*
 * Extends the data grid contract with a ControlEvent carrying ControlEventEventArgs.
 */
using System;
using Calvario.Velvelor.UI.Views.Contract.Events;

namespace Calvario.Velvelor.UI.Views.Contract
{
    public interface IDataGridAdapter : IDataGrid
    {
        event EventHandler<ControlEventEventArgs> ControlEvent;
    }
}
