// Stand-in for the commercial Syncfusion WPF theme (assembly Syncfusion.Themes.Windows11Dark.WPF): the settings a caller registers with
// SfSkinManager.RegisterThemeSettings; themes are look only, the stand-in applies none.
using System.Windows.Media;

namespace Syncfusion.Themes.Windows11Dark.WPF
{
    public class Windows11DarkThemeSettings
    {
        public Brush PrimaryBackground { get; set; }
    }
}
