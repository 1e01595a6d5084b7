/*
 * Hosts an UnterkategorienBearbeiten control in a window whose title depends on the template flag,
 * and passes the window itself to the control as its parent.
 */
using System.Windows;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaktionslogik für UnterkategorienBearbeitenWnd.xaml
    /// </summary>
    public partial class UnterkategorienBearbeitenWnd : Window
    {
        public UnterkategorienBearbeitenWnd(bool vorlagenBearbeitung)
        {
            InitializeComponent();
            Title = (vorlagenBearbeitung ? "Vorlagen-Unterkategorien" : "Unterkategorien") + " bearbeiten";
            var uk = new UnterkategorienBearbeiten(vorlagenBearbeitung, this);
            mainGrid.Children.Add(uk);
        }
    }
}
