// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.GridView): plain WPF/.NET code, called members only.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.GridView")]

// Some XAML reaches the theme manager through this assembly (clr-namespace:Telerik.Windows.Controls;assembly=Telerik.Windows.Controls.GridView).
[assembly: System.Runtime.CompilerServices.TypeForwardedTo(typeof(Telerik.Windows.Controls.StyleManager))]
