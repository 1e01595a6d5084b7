/*
 * Code-behind for a VAT input control. Clicking a suggested value copies it into the Mwst field,
 * the options button opens the field's context menu, and Enter moves focus on.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Input;

namespace ProfiBuchen {
  public partial class MwstControl {

    private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

    public MwstControl() {
      InitializeComponent();
    }

    private void Mwst_PreviewMouseDown(object sender, MouseButtonEventArgs e) {
      try {
        // Only a left-button press on a TextBlock counts. Its text is parsed with the current
        // culture, so "19" sets PercentValue to 19; text that fails to parse is logged.
        if (e.LeftButton == MouseButtonState.Pressed && e.OriginalSource is System.Windows.Controls.TextBlock) {
          this.Mwst.PercentValue = Double.Parse(((System.Windows.Controls.TextBlock)(e.OriginalSource)).Text);
        }
      } catch (Exception ex) {
        Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
      }
    }

    private void MwstOptionen_Click(object sender, System.Windows.RoutedEventArgs e) {
      // The menu receives the control's DataContext before it opens, because a ContextMenu does
      // not inherit it from the element it belongs to.
      this.Mwst.ContextMenu.DataContext = DataContext;
      this.Mwst.ContextMenu.IsOpen = true;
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
  }
}
