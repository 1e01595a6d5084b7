/*
 * Code-behind for an amount input control. Clicking a suggested value copies it into the Betrag
 * field, the options button opens the field's context menu, and Enter moves focus on.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ProfiBuchen {
  public partial class RechBetragControl {

    private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

    public RechBetragControl() {
      InitializeComponent();
    }

    private void BetragOptionen_Click(object sender, System.Windows.RoutedEventArgs e) {
      // The menu receives the control's DataContext before it opens, because a ContextMenu does
      // not inherit it from the element it belongs to.
      this.Betrag.ContextMenu.DataContext = DataContext;
      this.Betrag.ContextMenu.IsOpen = true;
    }

    private void Betrag_PreviewMouseDown(object sender, MouseButtonEventArgs e) {
      try {
        if (e.LeftButton == MouseButtonState.Pressed && e.OriginalSource is TextBlock) {
          // The text is parsed as a decimal with the current culture. Text that fails to parse is
          // logged and leaves Value unchanged.
          this.Betrag.Value = Decimal.Parse(((TextBlock)e.OriginalSource).Text);
        }
      } catch (Exception ex) {
        Logger.Error(ex, MethodBase.GetCurrentMethod().Name);
      }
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
