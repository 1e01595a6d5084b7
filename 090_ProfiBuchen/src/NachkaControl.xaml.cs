/*
 * Handles the Delete key in the extra-costs amount grid. It first collapses the rows without a
 * project search term into one row at the end, then removes the selected row.
 */
using System.Linq;
using System.Windows.Input;

namespace ProfiBuchen {

  public partial class NachkaControl {

    public NachkaControl() {
      InitializeComponent();
    }

    private void datagridKeyDown(object sender, KeyEventArgs e) {
      if (e.Key == Key.Delete) {
        var grid = (Syncfusion.UI.Xaml.Grid.SfDataGrid)sender;
        var mainvm = (MainVM)DataContext;
        var selected = (Projektbetrag)grid.SelectedItem;

        // With a single row, nothing is reordered or removed.
        if (mainvm.Nachkabeträge.Beträge.Count > 1) {
          var nullSuchbegriff = mainvm.Nachkabeträge.Beträge
            .Where(betrag => string.IsNullOrEmpty(betrag.ProjektSuchbegriff))
            .ToList();

          foreach (var item in nullSuchbegriff) {
            mainvm.Nachkabeträge.Beträge.Remove(item);
          }
          // Only the first empty-search-term row is added back, at the end. For example, rows A,
          // "", B, "" become A, B, "".
          if (nullSuchbegriff.Count > 0) {
            mainvm.Nachkabeträge.Beträge.Add(nullSuchbegriff.First());
          }

          // Removes the row that was selected before the reordering above.
          if (selected != null) {
            mainvm.Nachkabeträge.Beträge.Remove(selected);
          }
        }
      }
    }
  }
}
