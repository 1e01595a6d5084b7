// Stand-in for MahApps.Metro (not served here): its MetroWindow is a plain WPF window, reached through
// xmlns:mah="http://metro.mahapps.com/winfx/xaml/controls".
using System.Windows;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")]

namespace MahApps.Metro.Controls
{
    public class MetroWindow : Window { }
}
