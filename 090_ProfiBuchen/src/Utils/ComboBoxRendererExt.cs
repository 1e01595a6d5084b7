/*
 * Syncfusion grid combo-box cell renderer that opens the drop-down list as soon as the cell's
 * editor loads.
 */
using System.Windows;
using System.Windows.Controls;
using Syncfusion.UI.Xaml.Grid.Cells;

namespace ProfiBuchen.Utils;

public class ComboBoxRendererExt : GridCellComboBoxRenderer
{
    protected override void OnEditElementLoaded(object sender, RoutedEventArgs e)
    {
        base.OnEditElementLoaded(sender, e);
        (sender as ComboBox).IsDropDownOpen = true;
    }
}
