/*
 * Defines an ARGB color value type that is independent of UI toolkits, with a fixed set of named
 * presets and conversions to and from System.Drawing.Color and System.Windows.Media.Color. Each
 * color is four byte channels. Two colors are equal when all four channels match, and the hash is
 * built from the same four bytes, so equal colors always hash alike. The static constructor fills
 * every preset once, before first use. Conversions copy only the channel bytes, so names and other
 * state on the toolkit colors are not carried across.
 */
namespace Calvobex.GoogleMap.DisplaySettings
{ 
    /// <summary>
    /// Mutable value type: assigning or passing a CalvobexColor copies all four channels, so
    /// changing a copy never affects the original. The default value, new CalvobexColor(), has all
    /// four channels at zero: fully transparent black.
    /// </summary>
    public struct CalvobexColor
    {
        /// <summary>
        /// The presets are static readonly, so the field itself cannot be replaced after the static
        /// constructor runs. Reading a preset into a variable yields a copy, and setting A, R, G or
        /// B on that copy leaves the preset unchanged.
        /// </summary>
        public static readonly CalvobexColor ActiveBorder;
        public static readonly CalvobexColor ActiveCaption;
        public static readonly CalvobexColor ActiveCaptionText;
        public static readonly CalvobexColor AppWorkspace;
        public static readonly CalvobexColor Control;
        public static readonly CalvobexColor ControlDark;
        public static readonly CalvobexColor ControlDarkDark;
        public static readonly CalvobexColor ControlLight;
        public static readonly CalvobexColor ControlLightLight;
        public static readonly CalvobexColor ControlText;
        public static readonly CalvobexColor Desktop;
        public static readonly CalvobexColor GrayText;
        public static readonly CalvobexColor Highlight;
        public static readonly CalvobexColor HighlightText;
        public static readonly CalvobexColor HotTrack;
        public static readonly CalvobexColor InactiveBorder;
        public static readonly CalvobexColor InactiveCaption;
        public static readonly CalvobexColor InactiveCaptionText;
        public static readonly CalvobexColor Info;
        public static readonly CalvobexColor InfoText;
        public static readonly CalvobexColor Menu;
        public static readonly CalvobexColor MenuText;
        public static readonly CalvobexColor ScrollBar;
        public static readonly CalvobexColor Window;
        public static readonly CalvobexColor WindowFrame;
        public static readonly CalvobexColor WindowText;
        /// <summary>
        /// Not the zero value: it is assigned alpha 0 with white channels in the static
        /// constructor. Because Equals compares alpha as well, Transparent is equal neither to
        /// White nor to default(CalvobexColor).
        /// </summary>
        public static readonly CalvobexColor Transparent;
        public static readonly CalvobexColor AliceBlue;
        public static readonly CalvobexColor AntiqueWhite;
        public static readonly CalvobexColor Aqua;
        public static readonly CalvobexColor Aquamarine;
        public static readonly CalvobexColor Azure;
        public static readonly CalvobexColor Beige;
        public static readonly CalvobexColor Bisque;
        public static readonly CalvobexColor Black;
        public static readonly CalvobexColor BlanchedAlmond;
        public static readonly CalvobexColor Blue;
        public static readonly CalvobexColor BlueViolet;
        public static readonly CalvobexColor Brown;
        public static readonly CalvobexColor BurlyWood;
        public static readonly CalvobexColor CadetBlue;
        public static readonly CalvobexColor Chartreuse;
        public static readonly CalvobexColor Chocolate;
        public static readonly CalvobexColor Coral;
        public static readonly CalvobexColor CornflowerBlue;
        public static readonly CalvobexColor Cornsilk;
        public static readonly CalvobexColor Crimson;
        public static readonly CalvobexColor Cyan;
        public static readonly CalvobexColor DarkBlue;
        public static readonly CalvobexColor DarkCyan;
        public static readonly CalvobexColor DarkGoldenrod;
        public static readonly CalvobexColor DarkGray;
        public static readonly CalvobexColor DarkGreen;
        public static readonly CalvobexColor DarkKhaki;
        public static readonly CalvobexColor DarkMagenta;
        public static readonly CalvobexColor DarkOliveGreen;
        public static readonly CalvobexColor DarkOrange;
        public static readonly CalvobexColor DarkOrchid;
        public static readonly CalvobexColor DarkRed;
        public static readonly CalvobexColor DarkSalmon;
        public static readonly CalvobexColor DarkSeaGreen;
        public static readonly CalvobexColor DarkSlateBlue;
        public static readonly CalvobexColor DarkSlateGray;
        public static readonly CalvobexColor DarkTurquoise;
        public static readonly CalvobexColor DarkViolet;
        public static readonly CalvobexColor DeepPink;
        public static readonly CalvobexColor DeepSkyBlue;
        public static readonly CalvobexColor DimGray;
        public static readonly CalvobexColor DodgerBlue;
        public static readonly CalvobexColor Firebrick;
        public static readonly CalvobexColor FloralWhite;
        public static readonly CalvobexColor ForestGreen;
        public static readonly CalvobexColor Fuchsia;
        public static readonly CalvobexColor Gainsboro;
        public static readonly CalvobexColor GhostWhite;
        public static readonly CalvobexColor Gold;
        public static readonly CalvobexColor Goldenrod;
        public static readonly CalvobexColor Gray;
        public static readonly CalvobexColor Green;
        public static readonly CalvobexColor GreenYellow;
        public static readonly CalvobexColor Honeydew;
        public static readonly CalvobexColor HotPink;
        public static readonly CalvobexColor IndianRed;
        public static readonly CalvobexColor Indigo;
        public static readonly CalvobexColor Ivory;
        public static readonly CalvobexColor Khaki;
        public static readonly CalvobexColor Lavender;
        public static readonly CalvobexColor LavenderBlush;
        public static readonly CalvobexColor LawnGreen;
        public static readonly CalvobexColor LemonChiffon;
        public static readonly CalvobexColor LightBlue;
        public static readonly CalvobexColor LightCoral;
        public static readonly CalvobexColor LightCyan;
        public static readonly CalvobexColor LightGoldenrodYellow;
        public static readonly CalvobexColor LightGray;
        public static readonly CalvobexColor LightGreen;
        public static readonly CalvobexColor LightPink;
        public static readonly CalvobexColor LightSalmon;
        public static readonly CalvobexColor LightSeaGreen;
        public static readonly CalvobexColor LightSkyBlue;
        public static readonly CalvobexColor LightSlateGray;
        public static readonly CalvobexColor LightSteelBlue;
        public static readonly CalvobexColor LightYellow;
        public static readonly CalvobexColor Lime;
        public static readonly CalvobexColor LimeGreen;
        public static readonly CalvobexColor Linen;
        public static readonly CalvobexColor Magenta;
        public static readonly CalvobexColor Maroon;
        public static readonly CalvobexColor MediumAquamarine;
        public static readonly CalvobexColor MediumBlue;
        public static readonly CalvobexColor MediumOrchid;
        public static readonly CalvobexColor MediumPurple;
        public static readonly CalvobexColor MediumSeaGreen;
        public static readonly CalvobexColor MediumSlateBlue;
        public static readonly CalvobexColor MediumSpringGreen;
        public static readonly CalvobexColor MediumTurquoise;
        public static readonly CalvobexColor MediumVioletRed;
        public static readonly CalvobexColor MidnightBlue;
        public static readonly CalvobexColor MintCream;
        public static readonly CalvobexColor MistyRose;
        public static readonly CalvobexColor Moccasin;
        public static readonly CalvobexColor NavajoWhite;
        public static readonly CalvobexColor Navy;
        public static readonly CalvobexColor OldLace;
        public static readonly CalvobexColor Olive;
        public static readonly CalvobexColor OliveDrab;
        public static readonly CalvobexColor Orange;
        public static readonly CalvobexColor OrangeRed;
        public static readonly CalvobexColor Orchid;
        public static readonly CalvobexColor PaleGoldenrod;
        public static readonly CalvobexColor PaleGreen;
        public static readonly CalvobexColor PaleTurquoise;
        public static readonly CalvobexColor PaleVioletRed;
        public static readonly CalvobexColor PapayaWhip;
        public static readonly CalvobexColor PeachPuff;
        public static readonly CalvobexColor Peru;
        public static readonly CalvobexColor Pink;
        public static readonly CalvobexColor Plum;
        public static readonly CalvobexColor PowderBlue;
        public static readonly CalvobexColor Purple;
        public static readonly CalvobexColor Red;
        public static readonly CalvobexColor RosyBrown;
        public static readonly CalvobexColor RoyalBlue;
        public static readonly CalvobexColor SaddleBrown;
        public static readonly CalvobexColor Salmon;
        public static readonly CalvobexColor SandyBrown;
        public static readonly CalvobexColor SeaGreen;
        public static readonly CalvobexColor SeaShell;
        public static readonly CalvobexColor Sienna;
        public static readonly CalvobexColor Silver;
        public static readonly CalvobexColor SkyBlue;
        public static readonly CalvobexColor SlateBlue;
        public static readonly CalvobexColor SlateGray;
        public static readonly CalvobexColor Snow;
        public static readonly CalvobexColor SpringGreen;
        public static readonly CalvobexColor SteelBlue;
        public static readonly CalvobexColor Tan;
        public static readonly CalvobexColor Teal;
        public static readonly CalvobexColor Thistle;
        public static readonly CalvobexColor Tomato;
        public static readonly CalvobexColor Turquoise;
        public static readonly CalvobexColor Violet;
        public static readonly CalvobexColor Wheat;
        public static readonly CalvobexColor White;
        public static readonly CalvobexColor WhiteSmoke;
        public static readonly CalvobexColor Yellow;
        public static readonly CalvobexColor YellowGreen;
        public static readonly CalvobexColor ButtonFace;
        public static readonly CalvobexColor ButtonHighlight;
        public static readonly CalvobexColor ButtonShadow;
        public static readonly CalvobexColor GradientActiveCaption;
        public static readonly CalvobexColor GradientInactiveCaption;
        public static readonly CalvobexColor MenuBar;
        public static readonly CalvobexColor MenuHighlight;


        /// <summary>
        /// Each channel is a byte, so its range is fixed at 0–255 and no clamping is needed
        /// anywhere in the type. A is the alpha channel: 0 is fully transparent and 255 fully
        /// opaque, as in the ARGB convention used by both toolkits converted below.
        /// </summary>
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        /// <summary>
        /// Argument order is alpha first, then red, green, blue. For example, new
        /// CalvobexColor(255, 255, 0, 0) is opaque red and equals the Red preset.
        /// </summary>
        public CalvobexColor(byte a, byte r, byte g, byte b)
        {
            this.A = a;
            this.R = r;
            this.G = g;
            this.B = b;
        }

        public override bool Equals(object obj)
        {
            // The unboxing cast throws for null or for any boxed type other than CalvobexColor,
            // including a System.Drawing or WPF color with the same channels. The catch turns each
            // of those cases into false instead of letting the exception escape.
            try
            {
                CalvobexColor color = (CalvobexColor)obj;

                // All four channels must match for a true result; the order of the comparisons
                // does not change it. Aqua and Cyan are both (255, 0, 255, 255), so they compare
                // equal. Transparent (0, 255, 255, 255) and White (255, 255, 255, 255) differ only
                // in A, so they do not.
                if (
                    G == color.G &&
                    A == color.A &&
                    R == color.R &&
                    B == color.B
                    ) return true;
                else return false;
            }
            catch { return false; }
        }

        /// <summary>
        /// Byte.GetHashCode returns the byte value itself, so this is the XOR of the four channel
        /// values and always lies between 0 and 255. Equal colors therefore always produce equal
        /// hashes, as Equals requires. Worked example: Red is 255 ^ 255 ^ 0 ^ 0 = 0, and Black is
        /// 255 ^ 0 ^ 0 ^ 0 = 255. Because XOR ignores order, colors whose channels are permutations
        /// of one another share a hash.
        /// </summary>
        public override int GetHashCode() => A.GetHashCode() ^ R.GetHashCode() ^ G.GetHashCode() ^ B.GetHashCode();

        /// <summary>
        /// Keeps R, G and B from the given color and replaces only alpha. For example, From(128,
        /// Red) gives (128, 255, 0, 0). The color argument arrives as a copy, so the caller's value
        /// is untouched.
        /// </summary>
        public static CalvobexColor From(byte alpha, CalvobexColor color) => new CalvobexColor(alpha, color.R, color.G, color.B);

        /// <summary>
        /// Despite the name, only three channels are taken and alpha is fixed at 255, so the result
        /// is always fully opaque. For example, FromArgb(255, 165, 0) equals the Orange preset.
        /// </summary>
        public static CalvobexColor FromArgb(byte red, byte green, byte blue) => new CalvobexColor(255, red, green, blue);

        /// <summary>
        /// The byte channels widen to int for the System.Drawing overload, so its 0–255 range check
        /// can never fail here. The result is an unnamed color. System.Drawing.Color equality also
        /// compares known-color state, so the result is not == Color.Red even when its channels
        /// match.
        /// </summary>
        public static System.Drawing.Color ConvertToDrawingColor(CalvobexColor color) => System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B);





        /// <summary>
        /// Overload resolution picks this version or the WPF version by the argument's static type.
        /// Only the four channel bytes survive the conversion; the name and known-color identity of
        /// the source are dropped. For a system color, the channel values read at the moment of the
        /// call are copied as plain numbers.
        /// </summary>
        public static CalvobexColor ConvertFrom(System.Drawing.Color color)
        {
            // The default value starts at (0, 0, 0, 0), but the four assignments below overwrite
            // every channel, so nothing of the zero value remains in the result.
            CalvobexColor defaultColor = new CalvobexColor();

            defaultColor.A = color.A;
            defaultColor.R = color.R;
            defaultColor.G = color.G;
            defaultColor.B = color.B;

            // This assignment copies the struct, so the value returned is identical in all four
            // channels to defaultColor.
            CalvobexColor wColor = defaultColor;

            return wColor;
        }



        /// <summary>
        /// System.Windows.Media.Color.FromArgb takes bytes directly, so each channel maps one to
        /// one with no widening. ConvertFrom applied to the result returns a color that Equals the
        /// input.
        /// </summary>
        public static System.Windows.Media.Color ConvertToMediaColor(CalvobexColor color) => System.Windows.Media.Color.FromArgb(color.A, color.R, color.G, color.B);

        /// <summary>
        /// Reads only the byte properties A, R, G and B of the WPF color. Its floating-point scRGB
        /// values are not consulted, so any precision beyond bytes is lost.
        /// </summary>
        public static CalvobexColor ConvertFrom(System.Windows.Media.Color color)
        {
            // As in the System.Drawing overload, every channel of the zero-initialised value is
            // overwritten before it is returned.
            CalvobexColor defaultColor = new CalvobexColor();
            defaultColor.A = color.A;
            defaultColor.R = color.R;
            defaultColor.G = color.G;
            defaultColor.B = color.B;

            CalvobexColor wColor = defaultColor;

            return wColor;
        }





        /// <summary>
        /// Runs once, before the first access to any static member or the first explicit
        /// constructor call. It assigns every preset declared above. A preset added to the field
        /// list but not assigned here would stay at (0, 0, 0, 0), which Equals distinguishes from
        /// Transparent.
        /// </summary>
        static CalvobexColor()
        {
            // The system-style presets hold fixed numbers rather than values read from the
            // operating system, so they never follow the user's theme. Several share values:
            // ActiveCaptionText, ControlText, Desktop, InactiveCaptionText, InfoText, MenuText and
            // WindowText all equal Black, and ControlLight, GrayText and ScrollBar are all (255,
            // 212, 208, 200).
            ActiveBorder = new CalvobexColor(255, 180, 180, 180);
            ActiveCaption = new CalvobexColor(255, 153, 180, 209);
            ActiveCaptionText = new CalvobexColor(255, 0, 0, 0);
            AppWorkspace = new CalvobexColor(255, 128, 128, 128);
            Control = new CalvobexColor(255, 240, 240, 240);
            ControlDark = new CalvobexColor(255, 160, 160, 160);
            ControlDarkDark = new CalvobexColor(255, 105, 105, 105);
            ControlLight = new CalvobexColor(255, 212, 208, 200);
            ControlLightLight = new CalvobexColor(255, 255, 255, 255);
            ControlText = new CalvobexColor(255, 0, 0, 0);
            Desktop = new CalvobexColor(255, 0, 0, 0);
            GrayText = new CalvobexColor(255, 212, 208, 200);
            Highlight = new CalvobexColor(255, 0, 36, 215);
            HighlightText = new CalvobexColor(255, 255, 255, 255);
            HotTrack = new CalvobexColor(255, 0, 102, 204);
            InactiveBorder = new CalvobexColor(255, 244, 208, 252);
            InactiveCaption = new CalvobexColor(255, 191, 205, 219);
            InactiveCaptionText = new CalvobexColor(255, 0, 0, 0);
            Info = new CalvobexColor(255, 255, 255, 225);
            InfoText = new CalvobexColor(255, 0, 0, 0);
            Menu = new CalvobexColor(255, 240, 240, 240);
            MenuText = new CalvobexColor(255, 0, 0, 0);
            ScrollBar = new CalvobexColor(255, 212, 208, 200);
            Window = new CalvobexColor(255, 255, 255, 255);
            WindowFrame = new CalvobexColor(255, 100, 100, 100);
            WindowText = new CalvobexColor(255, 0, 0, 0);

            // Alpha 0 makes this fully transparent whatever the color channels hold; here they are
            // white.
            Transparent = new CalvobexColor(0, 255, 255, 255);
            // The named colors start here. Aqua and Cyan share (255, 0, 255, 255), and Fuchsia and
            // Magenta share (255, 255, 0, 255). Each pair is equal under Equals and has the same
            // hash.
            AliceBlue = new CalvobexColor(255, 240, 248, 255);
            AntiqueWhite = new CalvobexColor(255, 250, 235, 215);
            Aqua = new CalvobexColor(255, 0, 255, 255);
            Aquamarine = new CalvobexColor(255, 127, 255, 212);
            Azure = new CalvobexColor(255, 240, 255, 255);
            Beige = new CalvobexColor(255, 245, 245, 220);
            Bisque = new CalvobexColor(255, 255, 228, 196);
            Black = new CalvobexColor(255, 0, 0, 0);
            BlanchedAlmond = new CalvobexColor(255, 255, 235, 205);
            Blue = new CalvobexColor(255, 0, 0, 255);
            BlueViolet = new CalvobexColor(255, 138, 43, 226);
            Brown = new CalvobexColor(255, 165, 42, 42);
            BurlyWood = new CalvobexColor(255, 222, 184, 135);
            CadetBlue = new CalvobexColor(255, 95, 158, 160);
            Chartreuse = new CalvobexColor(255, 127, 255, 0);
            Chocolate = new CalvobexColor(255, 210, 105, 30);
            Coral = new CalvobexColor(255, 255, 127, 80);
            CornflowerBlue = new CalvobexColor(255, 100, 149, 237);
            Cornsilk = new CalvobexColor(255, 255, 248, 220);
            Crimson = new CalvobexColor(255, 220, 20, 60);
            Cyan = new CalvobexColor(255, 0, 255, 255);
            DarkBlue = new CalvobexColor(255, 0, 0, 139);
            DarkCyan = new CalvobexColor(255, 0, 139, 139);
            DarkGoldenrod = new CalvobexColor(255, 184, 134, 11);
            // DarkGray is (169, 169, 169), which is lighter than Gray (128, 128, 128) assigned
            // further down. Choosing a preset by its name alone can therefore give an unexpected
            // brightness.
            DarkGray = new CalvobexColor(255, 169, 169, 169);
            DarkGreen = new CalvobexColor(255, 0, 100, 0);
            DarkKhaki = new CalvobexColor(255, 189, 183, 107);
            DarkMagenta = new CalvobexColor(255, 139, 0, 139);
            DarkOliveGreen = new CalvobexColor(255, 85, 107, 47);
            DarkOrange = new CalvobexColor(255, 255, 140, 0);
            DarkOrchid = new CalvobexColor(255, 153, 50, 204);
            DarkRed = new CalvobexColor(255, 139, 0, 0);
            DarkSalmon = new CalvobexColor(255, 233, 150, 122);
            DarkSeaGreen = new CalvobexColor(255, 143, 188, 139);
            DarkSlateBlue = new CalvobexColor(255, 72, 61, 139);
            DarkSlateGray = new CalvobexColor(255, 47, 79, 79);
            DarkTurquoise = new CalvobexColor(255, 0, 206, 209);
            DarkViolet = new CalvobexColor(255, 148, 0, 211);
            DeepPink = new CalvobexColor(255, 255, 20, 147);
            DeepSkyBlue = new CalvobexColor(255, 0, 191, 255);
            DimGray = new CalvobexColor(255, 105, 105, 105);
            DodgerBlue = new CalvobexColor(255, 30, 144, 255);
            Firebrick = new CalvobexColor(255, 178, 34, 34);
            FloralWhite = new CalvobexColor(255, 255, 250, 240);
            ForestGreen = new CalvobexColor(255, 34, 139, 34);
            Fuchsia = new CalvobexColor(255, 255, 0, 255);
            Gainsboro = new CalvobexColor(255, 220, 220, 220);
            GhostWhite = new CalvobexColor(255, 248, 248, 255);
            Gold = new CalvobexColor(255, 255, 215, 0);
            Goldenrod = new CalvobexColor(255, 218, 165, 32);
            // Gray uses the same channels as AppWorkspace, so the two compare equal.
            Gray = new CalvobexColor(255, 128, 128, 128);
            Green = new CalvobexColor(255, 0, 128, 0);
            GreenYellow = new CalvobexColor(255, 173, 255, 47);
            Honeydew = new CalvobexColor(255, 240, 255, 240);
            HotPink = new CalvobexColor(255, 255, 105, 180);
            IndianRed = new CalvobexColor(255, 205, 92, 92);
            Indigo = new CalvobexColor(255, 75, 0, 130);
            Ivory = new CalvobexColor(255, 255, 255, 240);
            Khaki = new CalvobexColor(255, 240, 230, 140);
            Lavender = new CalvobexColor(255, 230, 230, 250);
            LavenderBlush = new CalvobexColor(255, 255, 240, 245);
            LawnGreen = new CalvobexColor(255, 124, 252, 0);
            LemonChiffon = new CalvobexColor(255, 255, 250, 205);
            LightBlue = new CalvobexColor(255, 173, 216, 230);
            LightCoral = new CalvobexColor(255, 240, 128, 128);
            LightCyan = new CalvobexColor(255, 224, 255, 255);
            LightGoldenrodYellow = new CalvobexColor(255, 250, 250, 210);
            LightGray = new CalvobexColor(255, 211, 211, 211);
            LightGreen = new CalvobexColor(255, 144, 238, 144);
            LightPink = new CalvobexColor(255, 255, 182, 193);
            LightSalmon = new CalvobexColor(255, 255, 160, 122);
            LightSeaGreen = new CalvobexColor(255, 32, 178, 170);
            LightSkyBlue = new CalvobexColor(255, 135, 206, 250);
            LightSlateGray = new CalvobexColor(255, 119, 136, 153);
            LightSteelBlue = new CalvobexColor(255, 176, 196, 222);
            LightYellow = new CalvobexColor(255, 255, 255, 224);
            Lime = new CalvobexColor(255, 0, 255, 0);
            LimeGreen = new CalvobexColor(255, 50, 205, 50);
            Linen = new CalvobexColor(255, 250, 240, 230);
            Magenta = new CalvobexColor(255, 255, 0, 255);
            Maroon = new CalvobexColor(255, 128, 0, 0);
            MediumAquamarine = new CalvobexColor(255, 102, 205, 170);
            MediumBlue = new CalvobexColor(255, 0, 0, 205);
            MediumOrchid = new CalvobexColor(255, 186, 85, 211);
            MediumPurple = new CalvobexColor(255, 147, 112, 219);
            MediumSeaGreen = new CalvobexColor(255, 60, 179, 113);
            MediumSlateBlue = new CalvobexColor(255, 123, 104, 238);
            MediumSpringGreen = new CalvobexColor(255, 0, 250, 154);
            MediumTurquoise = new CalvobexColor(255, 72, 209, 204);
            MediumVioletRed = new CalvobexColor(255, 199, 21, 133);
            MidnightBlue = new CalvobexColor(255, 25, 25, 112);
            MintCream = new CalvobexColor(255, 245, 255, 250);
            MistyRose = new CalvobexColor(255, 255, 228, 225);
            Moccasin = new CalvobexColor(255, 255, 228, 181);
            NavajoWhite = new CalvobexColor(255, 255, 222, 173);
            Navy = new CalvobexColor(255, 0, 0, 128);
            OldLace = new CalvobexColor(255, 253, 245, 230);
            Olive = new CalvobexColor(255, 128, 128, 0);
            OliveDrab = new CalvobexColor(255, 107, 142, 35);
            Orange = new CalvobexColor(255, 255, 165, 0);
            OrangeRed = new CalvobexColor(255, 255, 69, 0);
            Orchid = new CalvobexColor(255, 218, 112, 214);
            PaleGoldenrod = new CalvobexColor(255, 238, 232, 170);
            PaleGreen = new CalvobexColor(255, 152, 251, 152);
            PaleTurquoise = new CalvobexColor(255, 175, 238, 238);
            PaleVioletRed = new CalvobexColor(255, 219, 112, 147);
            PapayaWhip = new CalvobexColor(255, 255, 239, 213);
            PeachPuff = new CalvobexColor(255, 255, 218, 185);
            Peru = new CalvobexColor(255, 205, 133, 63);
            Pink = new CalvobexColor(255, 255, 192, 203);
            Plum = new CalvobexColor(255, 221, 160, 221);
            PowderBlue = new CalvobexColor(255, 176, 224, 230);
            Purple = new CalvobexColor(255, 128, 0, 128);
            Red = new CalvobexColor(255, 255, 0, 0);
            RosyBrown = new CalvobexColor(255, 188, 143, 143);
            RoyalBlue = new CalvobexColor(255, 65, 105, 225);
            SaddleBrown = new CalvobexColor(255, 139, 69, 19);
            Salmon = new CalvobexColor(255, 250, 128, 114);
            SandyBrown = new CalvobexColor(255, 244, 164, 96);
            SeaGreen = new CalvobexColor(255, 46, 139, 87);
            SeaShell = new CalvobexColor(255, 255, 245, 238);
            Sienna = new CalvobexColor(255, 160, 82, 45);
            Silver = new CalvobexColor(255, 192, 192, 192);
            SkyBlue = new CalvobexColor(255, 135, 206, 235);
            SlateBlue = new CalvobexColor(255, 106, 90, 205);
            SlateGray = new CalvobexColor(255, 112, 128, 144);
            Snow = new CalvobexColor(255, 255, 250, 250);
            SpringGreen = new CalvobexColor(255, 0, 255, 127);
            SteelBlue = new CalvobexColor(255, 70, 130, 180);
            Tan = new CalvobexColor(255, 210, 180, 140);
            Teal = new CalvobexColor(255, 0, 128, 128);
            Thistle = new CalvobexColor(255, 216, 191, 216);
            Tomato = new CalvobexColor(255, 255, 99, 71);
            Turquoise = new CalvobexColor(255, 64, 224, 208);
            Violet = new CalvobexColor(255, 238, 130, 238);
            Wheat = new CalvobexColor(255, 245, 222, 179);
            // White equals ControlLightLight, HighlightText, Window, ButtonHighlight and
            // ControlLightLight's other copies under Equals, because all of them are (255, 255,
            // 255, 255).
            White = new CalvobexColor(255, 255, 255, 255);
            WhiteSmoke = new CalvobexColor(255, 245, 245, 245);
            Yellow = new CalvobexColor(255, 255, 255, 0);
            YellowGreen = new CalvobexColor(255, 153, 205, 50);
            // The last group repeats earlier values. ButtonFace and MenuBar equal Control and Menu
            // (255, 240, 240, 240), ButtonShadow equals ControlDark, and MenuHighlight equals
            // Highlight (255, 0, 36, 215).
            ButtonFace = new CalvobexColor(255, 240, 240, 240);
            ButtonHighlight = new CalvobexColor(255, 255, 255, 255);
            ButtonShadow = new CalvobexColor(255, 160, 160, 160);
            GradientActiveCaption = new CalvobexColor(255, 185, 209, 208);
            GradientInactiveCaption = new CalvobexColor(255, 215, 228, 145);
            MenuBar = new CalvobexColor(255, 240, 240, 240);
            MenuHighlight = new CalvobexColor(255, 0, 36, 215);
        }
    }
}
