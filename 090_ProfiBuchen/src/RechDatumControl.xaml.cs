/*
 * Code-behind for an invoice date control. Clicking a suggested date copies it into Belegdatum,
 * the options button opens its context menu, and Enter moves focus on.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ProfiBuchen {
  public partial class RechDatumControl {

    private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

    public RechDatumControl() {
      InitializeComponent();
    }
    private void KeyDown_Enter(object sender, KeyEventArgs e) {
      try {
        // Return moves focus to the next element in tab order and is marked handled so it routes
        // no further.
        if (e.Key == Key.Return) {
          var tRequest = new TraversalRequest(FocusNavigationDirection.Next);
          if (Keyboard.FocusedElement is UIElement keyboardFocus)
            keyboardFocus.MoveFocus(tRequest);
          e.Handled = true;
        }
      } catch (Exception ex) {
        Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
      }
    }

    private void Belegdatum_PreviewMouseDown(object sender, MouseButtonEventArgs e) {
      try {
        if (e.LeftButton == MouseButtonState.Pressed && e.OriginalSource is TextBlock) {
          // The text is parsed with the current culture. A string that is not a date is logged and
          // leaves Belegdatum unchanged.
          this.Belegdatum.DateTime = DateTime.Parse(((TextBlock)e.OriginalSource).Text);
        }
      } catch (Exception ex) {
        Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
      }
    }

    /// <summary>
    /// Unlike the other option handlers, this one takes the menu from the clicked button itself and
    /// gives it the control's DataContext before opening.
    /// </summary>
    private void DatumOptionen_Click(object sender, System.Windows.RoutedEventArgs e) {
      ((System.Windows.Controls.Button)sender).ContextMenu.DataContext = DataContext;
      ((System.Windows.Controls.Button)sender).ContextMenu.IsOpen = true;
    }
  }
}
