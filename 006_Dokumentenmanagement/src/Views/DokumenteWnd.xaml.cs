/*
 * Window that lists the given VerzeichnisseDokumente in lstDokumente and titles the list with the
 * device name passed in.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaction logic for DokumenteWnd.xaml
    /// </summary>
    public partial class DokumenteWnd : Window
    {
        public DokumenteWnd(List<Dokumentenmanagement.DB.VerzeichnisseDokumente> doks, string geraet)
        {
            InitializeComponent();
            lstDokumente.ItemsSource = doks;
            lblGeraet.Content = $"Dokumente auf {geraet}";
        }
    }
}
