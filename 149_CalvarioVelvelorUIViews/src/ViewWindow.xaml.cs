/*
 * Window that hosts a given view element under a given title and shows it modally.
 */
namespace Calvario.Velvelor.UI.Views
{
    using System.Windows;
    using Contract;


    /// <summary>
    /// Interaktionslogik für ViewWindow.xaml
    /// </summary>
    public partial class ViewWindow : Window, IViewWindow
    {
        public ViewWindow(UIElement view, string windowTitle)
        {
            InitializeComponent();
            Title = windowTitle;
            // An element that already has a visual parent elsewhere makes this Add throw.
            grdView.Children.Add(view);
        }

        public bool? ShowModal()
        {
            return this.ShowDialog();
        }
    }
}
