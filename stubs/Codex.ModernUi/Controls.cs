// Stand-in for the maker's library Codex.ModernUi (not in the repository): the members that 059's XAML sets.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

namespace Codex.ModernUi.Controls
{
    /// <summary>The window's menu bar: shows the menu put into MenuContent.</summary>
    [ContentProperty(nameof(MenuContent))]
    public class DefaultModernWindowMenu : ContentControl
    {
        public object MenuContent { get => Content; set => Content = value; }
    }

    /// <summary>An icon of a named icon bundle; shows the icon's name as text (the pictures are not here).</summary>
    [RuntimeNameProperty("ElementName")]
    public class IconEx : ContentControl
    {
        public string ElementName { get => base.Name; set => base.Name = value; }
        /// <summary>The icon's name (Name="add" names the icon, not the element).</summary>
        public new string Name { get => Icon; set => Icon = value; }
        public string Icon { get => Content as string; set => Content = value; }
        public string BundleName { get; set; }
    }
}
