/*
 * Shows unbooked invoices in an SfDataGrid and stores its sort order and column widths in MainVM
 * so they can be reapplied. Sort changes are saved as "Column:Direction" strings, and RefreshGrid
 * parses them back into sort descriptions. On load, the control subscribes RefreshGrid to MainVM's
 * refresh event, restores selected column widths, may hide one column, then applies the saved sort
 * once. The button handlers pass the control itself to MainVM commands.
 */
using Syncfusion.UI.Xaml.Grid;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ProfiBuchen
{
    /// <summary>
    /// Interaktionslogik für ListeRechnungenControl.xaml
    /// </summary>
    public partial class ListeRechnungenControl : UserControl
    {
        public ListeRechnungenControl()
        {
            InitializeComponent();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            ((MainVM)DataContext).OpenPDFCommand.Execute(this);
        }

        /// <summary>
        /// Replaces the whole stored list with the grid's current sort. For example, a descending
        /// sort on "Name" is stored as "Name:Descending".
        /// </summary>
        private void SfDataGrid_SortColumnsChanged(object sender, GridSortColumnsChangedEventArgs e)
        {
            ((MainVM)DataContext).UngebuchteRechnungenSortOrder.Clear();
            ((MainVM)DataContext).UngebuchteRechnungenSortOrder.AddRange(GridRechnungen.SortColumnDescriptions.Select(a => string.Format("{0}:{1}", a.ColumnName, a.SortDirection)));
        }

        /// <summary>
        /// The new width is stored under the resized column's index, which is where
        /// UserControl_Loaded reads it back.
        /// </summary>
        private void SfDataGrid_ResizingColumns(object sender, ResizingColumnsEventArgs e)
        {
            ((MainVM)DataContext).UngebuchteRechnungenColumnWidth[e.ColumnIndex] = e.Width;
        }

        private void RefreshGrid(object sender, EventArgs e)
        {
            try // beim 1.Start kann das Clear fehlschlagen
            {
                GridRechnungen.SortColumnDescriptions.Clear();
                foreach (var item in ((MainVM)DataContext).UngebuchteRechnungenSortOrder)
                {
                    SortColumnDescription column = new SortColumnDescription();
                    var str = item.Split(':');
                    column.ColumnName = str[0];

                    // Any direction text starting with "D" sorts descending and anything else
                    // ascending, so "Name:Descending" gives Descending. An entry without ':'
                    // throws at str[1], and the empty catch keeps the columns added before it.
                    if (str[1].StartsWith("D"))
                        column.SortDirection = ListSortDirection.Descending;
                    else
                        column.SortDirection = ListSortDirection.Ascending;

                    GridRechnungen.SortColumnDescriptions.Add(column);
                }
            }
            catch (Exception) { }
        }

        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            if (DataContext != null)
            {
                ((MainVM)DataContext).RefreshUngebuchteRechnungen += RefreshGrid;
                int i = 0;
                foreach (var item in ((MainVM)DataContext).UngebuchteRechnungenColumnWidth)
                {
                    switch (i)
                    {
                        // Cases 2 and 3 fall through to 4, so only the widths at positions 2–4 are
                        // restored. A stored 0 means no saved width, and the column keeps its XAML
                        // width.
                        case 2:
                            //Betr.Rechn
                        case 3:
                            //Rechnung/2.Mahnung
                        case 4:
                            //Name
                            if (item != 0)
                                ((GridColumn)GridRechnungen.Columns[i]).Width = item;
                            break;
                    }
                    i++;
                }
                // After the loop, i equals the number of stored widths, so that value picks the
                // column to hide.
                if (!((MainVM)DataContext).ProfibuchenSachbearbeiterAnzeigen)
                {
                    ((GridColumn)GridRechnungen.Columns[i]).IsHidden = true;
                }
                // Applies the saved sort right away, so it takes effect without waiting for the
                // refresh event.
                RefreshGrid(this, new EventArgs());
            }
        }

        private void Delete_Click(object sender, RoutedEventArgs e)
        {
            ((MainVM)DataContext).DeleteFileCommand.Execute(this);
        }
    }
}
