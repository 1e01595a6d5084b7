/*
 * Shows the settings window with the same dark theme settings the editor registers, registered
 * again before its XAML is built.
 */
using System.Windows;
using System.Windows.Media;
using Syncfusion.SfSkinManager;
using Syncfusion.Themes.Windows11Dark.WPF;

namespace CodexImageEditor;

public class EditorSettings {

}
public partial class SettingsWindow : Window {
    public SettingsWindow() {
        var windows11DarkTheme = new Windows11DarkThemeSettings() {
            PrimaryBackground = new SolidColorBrush(Color.FromRgb(227, 6, 19)) // CD-Rot
        };
        SfSkinManager.RegisterThemeSettings("Windows11Dark", windows11DarkTheme);
        InitializeComponent();
    }
}
