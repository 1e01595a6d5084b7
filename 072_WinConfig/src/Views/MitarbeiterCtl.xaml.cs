/*
 * A user control whose code-behind only loads its XAML.
 */
using System.Windows;
using System.Windows.Controls;


namespace WinConfig.Views;

public partial class MitarbeiterCtl : UserControl
{
    public MitarbeiterCtl()
    {
        
        InitializeComponent();
    }
}
