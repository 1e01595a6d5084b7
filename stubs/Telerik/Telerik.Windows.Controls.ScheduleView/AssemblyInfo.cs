// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.ScheduleView): plain WPF/.NET code, called members only.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.ScheduleView")]
