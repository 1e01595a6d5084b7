/*
 * Copies the text of a clicked TextBlock into the KundenNr text box, opens the text box's context
 * menu from an options button, and turns the Return key into a move to the next focusable element.
 * The mouse and key handlers log exceptions instead of letting them escape.
 */
using NLog;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ProfiBuchen
{
    /// <summary>
    /// Interaktionslogik für KundenNrControl.xaml
    /// </summary>
    public partial class KundenNrControl : UserControl
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        public KundenNrControl()
        {
            InitializeComponent();
        }

        private void KundenNr_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // PreviewMouseDown tunnels from the root down, so this runs before the clicked
                // element handles the press. Only left-button presses whose original source is a
                // TextBlock are used; any other press leaves the text unchanged.
                if (e.LeftButton == MouseButtonState.Pressed && e.OriginalSource is TextBlock)
                {
                    KundenNr.Text = ((TextBlock)e.OriginalSource).Text;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }

        private void KundenNrOptionen_Click(object sender, RoutedEventArgs e)
        {
            KundenNr.ContextMenu.DataContext = DataContext; // der Kontext muss auch zum contextMenü gesetzt werden.
            KundenNr.ContextMenu.IsOpen = true;
        }

        private void KeyDown_Enter(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.Key == Key.Return)
                {
                    // Focus moves in tab order from whatever element holds keyboard focus, which
                    // need not be the sender.
                    var request = new TraversalRequest(FocusNavigationDirection.Next);
                    var elementt = Keyboard.FocusedElement as UIElement;
                    if (elementt != null)
                    { elementt.MoveFocus(request); }

                    // Marking the event handled keeps the Return key from reaching later handlers.
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodInfo.GetCurrentMethod().Name);
            }
        }
    }
}
