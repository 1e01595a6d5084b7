// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls.Navigation; the ribbon): plain WPF/.NET code, called members only.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public enum ButtonSize { Small, Medium, Large }

    /// <summary>Ribbon: a tab control of ribbon tabs.</summary>
    public class RadRibbonView : TabControl { }

    /// <summary>Ribbon tab: a tab whose content is a row of groups (its Items).</summary>
    [System.Windows.Markup.ContentProperty(nameof(Items))]
    public class RadRibbonTab : TabItem
    {
        private readonly ItemsControl _groups;

        public RadRibbonTab()
        {
            var panel = new FrameworkElementFactory(typeof(StackPanel));
            panel.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
            _groups = new ItemsControl { ItemsPanel = new ItemsPanelTemplate(panel) };
            Content = _groups;
        }

        public ItemCollection Items => _groups.Items;
    }

    public class RadRibbonGroup : HeaderedItemsControl
    {
        public RadRibbonGroup()
        {
            var panel = new FrameworkElementFactory(typeof(StackPanel));
            panel.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
            ItemsPanel = new ItemsPanelTemplate(panel);
        }
    }

    internal static class RibbonContent
    {
        public static object Make(string text, ImageSource image)
        {
            var panel = new StackPanel();
            if (image != null) panel.Children.Add(new System.Windows.Controls.Image { Source = image, Height = 32 });
            panel.Children.Add(new TextBlock { Text = text, HorizontalAlignment = HorizontalAlignment.Center });
            return panel;
        }
    }

    public class RadRibbonButton : Button
    {
        private string _text;
        public string Text { get => _text; set { _text = value; Content = RibbonContent.Make(value, LargeImage ?? SmallImage); } }
        public ImageSource LargeImage { get; set; }
        public ImageSource SmallImage { get; set; }
        public ButtonSize Size { get; set; }
    }

    public class RadRibbonToggleButton : ToggleButton
    {
        private string _text;
        public string Text { get => _text; set { _text = value; Content = RibbonContent.Make(value, LargeImage ?? SmallImage); } }
        public ImageSource LargeImage { get; set; }
        public ImageSource SmallImage { get; set; }
        public ButtonSize Size { get; set; }
    }

    public class RadRibbonDropDownButton : RadDropDownButton
    {
        private string _text;
        public string Text { get => _text; set { _text = value; Content = RibbonContent.Make(value, LargeImage ?? SmallImage); } }
        public ImageSource LargeImage { get; set; }
        public ImageSource SmallImage { get; set; }
        public ButtonSize Size { get; set; }
    }
}
