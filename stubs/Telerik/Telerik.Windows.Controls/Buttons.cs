// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls): plain WPF/.NET code, called members only.
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Telerik.Windows.Controls
{
    /// <summary>Telerik push button: a plain WPF <see cref="Button"/>.</summary>
    public class RadButton : Button { }

    /// <summary>Telerik toggle button: a plain WPF <see cref="ToggleButton"/>.</summary>
    public class RadToggleButton : ToggleButton { }

    /// <summary>Telerik check box: a plain WPF <see cref="CheckBox"/>.</summary>
    public class RadCheckBox : CheckBox { }

    public enum ButtonSizeVariant { Mini, Small, Normal, Large }

    /// <summary>Round button: a plain WPF <see cref="Button"/>.</summary>
    public class RadRoundButton : Button
    {
        public ButtonSizeVariant SizeVariant { get; set; }
    }
}
