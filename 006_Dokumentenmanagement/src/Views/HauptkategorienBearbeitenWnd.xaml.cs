/*
 * Hosts a HauptkategorienBearbeiten control in this window, passing the same group CodexID and
 * mode and itself as parent; the title follows the template mode.
 */
using System.Windows;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaction logic for HauptkategorienBearbeitenWnd.xaml
    /// </summary>
    public partial class HauptkategorienBearbeitenWnd : Window
    {
        public HauptkategorienBearbeitenWnd(string adressgruppeCodexID, bool vorlagenBearbeitung)
        {
            this.InitializeComponent();
            base.Title = (vorlagenBearbeitung ? "Vorlagen-Hauptkategorien" : "Hauptkategorien") + " bearbeiten";
            HauptkategorienBearbeiten bearbeiten = new HauptkategorienBearbeiten(adressgruppeCodexID, vorlagenBearbeitung, this);
            this.mainGrid.Children.Add(bearbeiten);
        }
    }
}
