// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls): plain WPF/.NET code, called members only.
// Themes are look only: the stand-in keeps the chosen theme name and applies no styles.
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows;

namespace Telerik.Windows.Controls
{
    /// <summary>A named Telerik theme (a name in XAML, e.g. StyleManager.Theme="Summer").</summary>
    [TypeConverter(typeof(ThemeConverter))]
    public class Theme
    {
        public Theme() { Name = GetType().Name.Replace("Theme", ""); }
        public Theme(string name) { Name = name; }
        public string Name { get; }
        public override string ToString() => Name;
    }

    public class ThemeConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) => sourceType == typeof(string);
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) => new Theme((string)value);
    }

    public class Office_BlackTheme : Theme { }
    public class Office_BlueTheme : Theme { }
    public class Office_SilverTheme : Theme { }
    public class SummerTheme : Theme { }
    public class VistaTheme : Theme { }
    public class Windows7Theme : Theme { }
    public class Windows8Theme : Theme { }
    public class Expression_DarkTheme : Theme { }

    public static class StyleManager
    {
        public static Theme ApplicationTheme { get; set; }

        public static readonly DependencyProperty ThemeProperty =
            DependencyProperty.RegisterAttached("Theme", typeof(Theme), typeof(StyleManager), new PropertyMetadata(null));
        public static Theme GetTheme(DependencyObject element) => (Theme)element.GetValue(ThemeProperty);
        public static void SetTheme(DependencyObject element, Theme value) => element.SetValue(ThemeProperty, value);
    }
}
