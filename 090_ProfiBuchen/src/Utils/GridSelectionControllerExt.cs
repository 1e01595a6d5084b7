/*
 * Pressing Down on the last grid row first asks the main view model to add a new split amount,
 * then lets the base controller handle the key as usual.
 */
using System.Collections.ObjectModel;
using System.Windows.Input;
using Syncfusion.UI.Xaml.Grid;

namespace ProfiBuchen.Utils;

public class GridSelectionControllerExt : GridSelectionController
{
    public GridSelectionControllerExt(SfDataGrid datagrid) : base(datagrid)
    {
    }

    protected override void ProcessKeyDown(KeyEventArgs args)
    {
        if (args.Key == Key.Down)
        {
            var grid = (SfDataGrid)args.Source;
            // The casts require ItemsSource to be an ObservableCollection<SplitBetrag> and
            // DataContext a MainVM, and otherwise throw InvalidCastException.
            var itemIndex = ((ObservableCollection<SplitBetrag>)grid.ItemsSource).Count - 1;
            if (itemIndex == grid.SelectedIndex)
            {
                ((MainVM)grid.DataContext).SplitBeträge.AddNewBetrag();
            }
        }

        base.ProcessKeyDown(args);
    }
}
