/*
 * Code-behind for a user control that embeds an AnschriftView and, right after loading its XAML,
 * adapts that child's layout by relabelling fields, hiding some and collapsing a grid row. Control
 * interactions reach listeners through ControlEvent, as in the other views.
 */
namespace Calvario.Velvelor.UI.Views
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using Contract.Events;


    /// <summary>
    /// Interaktionslogik für PrjVorView.xaml
    /// </summary>
    public partial class PrjVorView : UserControl, Contract.IPrjVorView, Contract.IRaisesControlEvent
    {
        public event EventHandler<ControlEventEventArgs> ControlEvent;

        public void RaiseControlEvent(string controlName, string controlType, string eventType, object eventData)
        {
            ControlEvent?.Invoke(this, new ControlEventEventArgs(controlName, controlType, eventType, eventData));
        }

        public PrjVorView()
        {
            InitializeComponent();
            // Init must run after InitializeComponent, because the AnschriftView field and its
            // named children are only assigned when the XAML loads.
            Init();
        }

        private void Init()
        {
            AnschriftView.lblAnrede.Content = "Anrede:";
            AnschriftView.cmbBriefAnsprech.Visibility = Visibility.Hidden;
            // With the neighbouring combo box hidden, this one is stretched across two grid
            // columns to take up its space.
            AnschriftView.cmbAdressAnrede.SetValue(Grid.ColumnSpanProperty, 2);
            AnschriftView.lblHomepageMail.Content = "Mail:";
            AnschriftView.grdHomepage.Visibility = Visibility.Hidden;
            // Moves the mail grid into column 0 of its parent grid now that the homepage grid is
            // hidden.
            AnschriftView.grdEMail.SetValue(Grid.ColumnProperty, 0);
            // A zero height removes the row's space, since Hidden elements still take up layout
            // room; the row's controls are hidden as well.
            AnschriftView.rowPostfach.Height = new GridLength(0);
            AnschriftView.lblPostfach.Visibility = Visibility.Hidden;
            AnschriftView.txtPLZ2.Visibility = Visibility.Hidden;
            AnschriftView.txtPostfach.Visibility = Visibility.Hidden;
        }
    }
}
