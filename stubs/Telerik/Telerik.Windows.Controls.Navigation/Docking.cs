// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.Navigation): plain WPF/.NET code, called members only.
namespace Telerik.Windows.Controls.Docking
{
    /// <summary>Where a pane is docked.</summary>
    public enum DockState { DockedLeft, DockedRight, DockedTop, DockedBottom, FloatingDockable, FloatingOnly }
}
