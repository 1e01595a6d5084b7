/*
 * Code-behind for a user control that only loads its XAML layout; PrjVorView reaches into its
 * named child elements and rearranges them.
 */
namespace Calvario.Velvelor.UI.Views
{
    using System.Windows.Controls;


    /// <summary>
    /// Interaktionslogik für AnschriftView.xaml
    /// </summary>
    public partial class AnschriftView : UserControl, Contract.IAnschriftView
    {
        public AnschriftView()
        {
            InitializeComponent();
        }
    }
}
