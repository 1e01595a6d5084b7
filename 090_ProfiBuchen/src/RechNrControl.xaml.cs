/*
 * Code-behind for an invoice number control. Clicking a suggested number copies it into
 * RechnungsNr, the options button opens its context menu, and Enter moves focus on.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ProfiBuchen {

  public partial class RechNrControl {

    private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

    public RechNrControl() {
      InitializeComponent();
    }

    private void RechnungsNr_PreviewMouseDown(object sender, MouseButtonEventArgs e) {
      try {
        if (e.LeftButton == MouseButtonState.Pressed && e.OriginalSource is TextBlock) {
          // The text is copied as it is, without parsing, so any clicked TextBlock text becomes
          // the invoice number.
          this.RechnungsNr.Text = ((TextBlock)e.OriginalSource).Text;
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

    private void RechnungsNrOptionen_Click(object sender, System.Windows.RoutedEventArgs e) {
      // The menu receives the control's DataContext before it opens, because a ContextMenu does
      // not inherit it from the element it belongs to.
      this.RechnungsNr.ContextMenu.DataContext = DataContext;
      this.RechnungsNr.ContextMenu.IsOpen = true;
    }
  }
}
