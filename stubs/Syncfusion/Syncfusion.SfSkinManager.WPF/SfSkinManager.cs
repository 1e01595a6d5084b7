// Stand-in for the commercial Syncfusion WPF library (assembly Syncfusion.SfSkinManager.WPF): themes are look only;
// the skin manager keeps the theme names and registered settings and applies no styles.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Markup;

namespace Syncfusion.SfSkinManager
{
    public class Theme
    {
        public Theme() { }
        public Theme(string themeName) { ThemeName = themeName; }
        public string ThemeName { get; set; }
    }

    /// <summary>{SkinManagerExtension ThemeName=...} gives a Theme.</summary>
    public class SkinManagerExtension : MarkupExtension
    {
        public string ThemeName { get; set; }
        public override object ProvideValue(IServiceProvider serviceProvider) => new Theme(ThemeName);
    }

    public static class SfSkinManager
    {
        private static readonly Dictionary<string, object> Settings = new Dictionary<string, object>();

        public static readonly DependencyProperty ThemeProperty = DependencyProperty.RegisterAttached("Theme", typeof(Theme), typeof(SfSkinManager));
        public static Theme GetTheme(DependencyObject d) => (Theme)d.GetValue(ThemeProperty);
        public static void SetTheme(DependencyObject d, Theme value) => d.SetValue(ThemeProperty, value);

        public static bool ApplyStylesOnApplication { get; set; }
        public static string ApplicationTheme { get; set; }

        public static void RegisterThemeSettings(string themeName, object settings) => Settings[themeName] = settings;
        public static object GetThemeSettings(string themeName) => Settings.TryGetValue(themeName, out var s) ? s : null;
    }
}
