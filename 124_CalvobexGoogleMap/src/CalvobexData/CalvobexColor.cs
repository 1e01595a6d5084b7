/*
 * Holds one ARGB color as four mutable bytes and converts it to and from hexadecimal text. The
 * named static colors are built once, in declaration order, mostly through the four-byte
 * constructor. Parsing goes through the string constructor, which reads only RR GG BB and always
 * yields full opacity. Formatting goes two ways: ToString gives all four channels as AARRGGBB,
 * while ToHexColorString and ToCssColorString give only RGB. Equality, the operators and the hash
 * code all cover all four channels, so two colors built by different routes are equal whenever
 * their bytes match.
 */
using System;
using System.Text;
using Calvobex.GoogleMap.Extensions;

namespace Calvobex.GoogleMap.CalvobexData {
  /// <summary>
  /// Value type: assignment, parameter passing and CopyTo each give an independent copy, so setting
  /// R on a copy leaves the original unchanged. default(CalvobexColor) has all four bytes zero,
  /// which is neither Black (alpha 255) nor Transparent (RGB 255), and it compares unequal to both.
  /// </summary>
  public struct CalvobexColor {
    /// <summary>
    /// Backing fields in A, R, G, B order; the properties read and write them with no validation,
    /// since any byte from 0 to 255 is a valid channel.
    /// </summary>
    private byte _a;
    private byte _r;
    private byte _g;
    private byte _b;


    /// <summary>
    /// The entries up to WindowText carry UI element names and are all opaque. Several share the
    /// same bytes (ActiveCaptionText, ControlText, Desktop and others are 255,0,0,0), so Equals
    /// treats them as the same color as Black.
    /// </summary>
    public static readonly CalvobexColor ActiveBorder = new CalvobexColor(255, 180, 180, 180);
    public static readonly CalvobexColor ActiveCaption = new CalvobexColor(255, 153, 180, 209);
    public static readonly CalvobexColor ActiveCaptionText = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor AppWorkspace = new CalvobexColor(255, 171, 171, 171);
    public static readonly CalvobexColor Control = new CalvobexColor(255, 240, 240, 240);
    public static readonly CalvobexColor ControlDark = new CalvobexColor(255, 160, 160, 160);
    public static readonly CalvobexColor ControlDarkDark = new CalvobexColor(255, 105, 105, 105);
    public static readonly CalvobexColor ControlLight = new CalvobexColor(255, 227, 227, 227);
    public static readonly CalvobexColor ControlLightLight = new CalvobexColor(255, 255, 255, 255);
    public static readonly CalvobexColor ControlText = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor Desktop = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor GrayText = new CalvobexColor(255, 109, 109, 109);
    public static readonly CalvobexColor Highlight = new CalvobexColor(255, 51, 153, 255);
    public static readonly CalvobexColor HighlightText = new CalvobexColor(255, 255, 255, 255);
    public static readonly CalvobexColor HotTrack = new CalvobexColor(255, 0, 102, 204);
    public static readonly CalvobexColor InactiveBorder = new CalvobexColor(255, 244, 247, 252);
    public static readonly CalvobexColor InactiveCaption = new CalvobexColor(255, 191, 205, 219);
    public static readonly CalvobexColor InactiveCaptionText = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor Info = new CalvobexColor(255, 255, 255, 225);
    public static readonly CalvobexColor InfoText = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor Menu = new CalvobexColor(255, 246, 246, 246);
    public static readonly CalvobexColor MenuText = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor ScrollBar = new CalvobexColor(255, 200, 200, 200);
    public static readonly CalvobexColor Window = new CalvobexColor(255, 255, 255, 255);
    public static readonly CalvobexColor WindowFrame = new CalvobexColor(255, 100, 100, 100);
    public static readonly CalvobexColor WindowText = new CalvobexColor(255, 0, 0, 0);
    /// <summary>
    /// Transparent is the only named color with alpha 0; its RGB stays 255,255,255, so
    /// ToCssColorString returns the same "#FFFFFF" as White and only ToString ("00FFFFFF") tells
    /// them apart.
    /// </summary>
    public static readonly CalvobexColor Transparent = new CalvobexColor(0, 255, 255, 255);
    /// <summary>
    /// From here the named colors run alphabetically with full alpha; pairs such as Aqua and Cyan,
    /// or Fuchsia and Magenta, hold identical bytes and therefore compare equal with == and share a
    /// hash code.
    /// </summary>
    public static readonly CalvobexColor AliceBlue = new CalvobexColor(255, 240, 248, 255);
    public static readonly CalvobexColor AntiqueWhite = new CalvobexColor(255, 250, 235, 215);
    public static readonly CalvobexColor Aqua = new CalvobexColor(255, 0, 255, 255);
    public static readonly CalvobexColor Aquamarine = new CalvobexColor(255, 127, 255, 212);
    public static readonly CalvobexColor Azure = new CalvobexColor(255, 240, 255, 255);
    public static readonly CalvobexColor Beige = new CalvobexColor(255, 245, 245, 220);
    public static readonly CalvobexColor Bisque = new CalvobexColor(255, 255, 228, 196);
    public static readonly CalvobexColor Black = new CalvobexColor(255, 0, 0, 0);
    public static readonly CalvobexColor BlanchedAlmond = new CalvobexColor(255, 255, 235, 205);
    public static readonly CalvobexColor Blue = new CalvobexColor(255, 0, 0, 255);
    public static readonly CalvobexColor BlueViolet = new CalvobexColor(255, 138, 43, 226);
    public static readonly CalvobexColor Brown = new CalvobexColor(255, 165, 42, 42);
    public static readonly CalvobexColor BurlyWood = new CalvobexColor(255, 222, 184, 135);
    public static readonly CalvobexColor CadetBlue = new CalvobexColor(255, 95, 158, 160);
    public static readonly CalvobexColor Chartreuse = new CalvobexColor(255, 127, 255, 0);
    public static readonly CalvobexColor Chocolate = new CalvobexColor(255, 210, 105, 30);
    public static readonly CalvobexColor Coral = new CalvobexColor(255, 255, 127, 80);
    public static readonly CalvobexColor CornflowerBlue = new CalvobexColor(255, 100, 149, 237);
    public static readonly CalvobexColor Cornsilk = new CalvobexColor(255, 255, 248, 220);
    public static readonly CalvobexColor Crimson = new CalvobexColor(255, 220, 20, 60);
    public static readonly CalvobexColor Cyan = new CalvobexColor(255, 0, 255, 255);
    public static readonly CalvobexColor DarkBlue = new CalvobexColor(255, 0, 0, 139);
    public static readonly CalvobexColor DarkCyan = new CalvobexColor(255, 0, 139, 139);
    public static readonly CalvobexColor DarkGoldenrod = new CalvobexColor(255, 184, 134, 11);
    public static readonly CalvobexColor DarkGray = new CalvobexColor(255, 169, 169, 169);
    public static readonly CalvobexColor DarkGreen = new CalvobexColor(255, 0, 100, 0);
    public static readonly CalvobexColor DarkKhaki = new CalvobexColor(255, 189, 183, 107);
    public static readonly CalvobexColor DarkMagenta = new CalvobexColor(255, 139, 0, 139);
    public static readonly CalvobexColor DarkOliveGreen = new CalvobexColor(255, 85, 107, 47);
    public static readonly CalvobexColor DarkOrange = new CalvobexColor(255, 255, 140, 0);
    public static readonly CalvobexColor DarkOrchid = new CalvobexColor(255, 153, 50, 204);
    public static readonly CalvobexColor DarkRed = new CalvobexColor(255, 139, 0, 0);
    public static readonly CalvobexColor DarkSalmon = new CalvobexColor(255, 233, 150, 122);
    public static readonly CalvobexColor DarkSeaGreen = new CalvobexColor(255, 143, 188, 139);
    public static readonly CalvobexColor DarkSlateBlue = new CalvobexColor(255, 72, 61, 139);
    public static readonly CalvobexColor DarkSlateGray = new CalvobexColor(255, 47, 79, 79);
    public static readonly CalvobexColor DarkTurquoise = new CalvobexColor(255, 0, 206, 209);
    public static readonly CalvobexColor DarkViolet = new CalvobexColor(255, 148, 0, 211);
    public static readonly CalvobexColor DeepPink = new CalvobexColor(255, 255, 20, 147);
    public static readonly CalvobexColor DeepSkyBlue = new CalvobexColor(255, 0, 191, 255);
    public static readonly CalvobexColor DimGray = new CalvobexColor(255, 105, 105, 105);
    public static readonly CalvobexColor DodgerBlue = new CalvobexColor(255, 30, 144, 255);
    public static readonly CalvobexColor Firebrick = new CalvobexColor(255, 178, 34, 34);
    public static readonly CalvobexColor FloralWhite = new CalvobexColor(255, 255, 250, 240);
    public static readonly CalvobexColor ForestGreen = new CalvobexColor(255, 34, 139, 34);
    public static readonly CalvobexColor Fuchsia = new CalvobexColor(255, 255, 0, 255);
    public static readonly CalvobexColor Gainsboro = new CalvobexColor(255, 220, 220, 220);
    public static readonly CalvobexColor GhostWhite = new CalvobexColor(255, 248, 248, 255);
    public static readonly CalvobexColor Gold = new CalvobexColor(255, 255, 215, 0);
    public static readonly CalvobexColor Goldenrod = new CalvobexColor(255, 218, 165, 32);
    public static readonly CalvobexColor Gray = new CalvobexColor(255, 128, 128, 128);
    public static readonly CalvobexColor Green = new CalvobexColor(255, 0, 128, 0);
    public static readonly CalvobexColor GreenYellow = new CalvobexColor(255, 173, 255, 47);
    public static readonly CalvobexColor Honeydew = new CalvobexColor(255, 240, 255, 240);
    public static readonly CalvobexColor HotPink = new CalvobexColor(255, 255, 105, 180);
    public static readonly CalvobexColor IndianRed = new CalvobexColor(255, 205, 92, 92);
    public static readonly CalvobexColor Indigo = new CalvobexColor(255, 75, 0, 130);
    public static readonly CalvobexColor Ivory = new CalvobexColor(255, 255, 255, 240);
    public static readonly CalvobexColor Khaki = new CalvobexColor(255, 240, 230, 140);
    public static readonly CalvobexColor Lavender = new CalvobexColor(255, 230, 230, 250);
    public static readonly CalvobexColor LavenderBlush = new CalvobexColor(255, 255, 240, 245);
    public static readonly CalvobexColor LawnGreen = new CalvobexColor(255, 124, 252, 0);
    public static readonly CalvobexColor LemonChiffon = new CalvobexColor(255, 255, 250, 205);
    public static readonly CalvobexColor LightBlue = new CalvobexColor(255, 173, 216, 230);
    public static readonly CalvobexColor LightCoral = new CalvobexColor(255, 240, 128, 128);
    public static readonly CalvobexColor LightCyan = new CalvobexColor(255, 224, 255, 255);
    public static readonly CalvobexColor LightGoldenrodYellow = new CalvobexColor(255, 250, 250, 210);
    public static readonly CalvobexColor LightGray = new CalvobexColor(255, 211, 211, 211);
    public static readonly CalvobexColor LightGreen = new CalvobexColor(255, 144, 238, 144);
    public static readonly CalvobexColor LightPink = new CalvobexColor(255, 255, 182, 193);
    public static readonly CalvobexColor LightSalmon = new CalvobexColor(255, 255, 160, 122);
    public static readonly CalvobexColor LightSeaGreen = new CalvobexColor(255, 32, 178, 170);
    public static readonly CalvobexColor LightSkyBlue = new CalvobexColor(255, 135, 206, 250);
    public static readonly CalvobexColor LightSlateGray = new CalvobexColor(255, 119, 136, 153);
    public static readonly CalvobexColor LightSteelBlue = new CalvobexColor(255, 176, 196, 222);
    public static readonly CalvobexColor LightYellow = new CalvobexColor(255, 255, 255, 224);
    public static readonly CalvobexColor Lime = new CalvobexColor(255, 0, 255, 0);
    public static readonly CalvobexColor LimeGreen = new CalvobexColor(255, 50, 205, 50);
    public static readonly CalvobexColor Linen = new CalvobexColor(255, 250, 240, 230);
    public static readonly CalvobexColor Magenta = new CalvobexColor(255, 255, 0, 255);
    public static readonly CalvobexColor Maroon = new CalvobexColor(255, 128, 0, 0);
    public static readonly CalvobexColor MediumAquamarine = new CalvobexColor(255, 102, 205, 170);
    public static readonly CalvobexColor MediumBlue = new CalvobexColor(255, 0, 0, 205);
    public static readonly CalvobexColor MediumOrchid = new CalvobexColor(255, 186, 85, 211);
    public static readonly CalvobexColor MediumPurple = new CalvobexColor(255, 147, 112, 219);
    public static readonly CalvobexColor MediumSeaGreen = new CalvobexColor(255, 60, 179, 113);
    public static readonly CalvobexColor MediumSlateBlue = new CalvobexColor(255, 123, 104, 238);
    public static readonly CalvobexColor MediumSpringGreen = new CalvobexColor(255, 0, 250, 154);
    public static readonly CalvobexColor MediumTurquoise = new CalvobexColor(255, 72, 209, 204);
    public static readonly CalvobexColor MediumVioletRed = new CalvobexColor(255, 199, 21, 133);
    public static readonly CalvobexColor MidnightBlue = new CalvobexColor(255, 25, 25, 112);
    public static readonly CalvobexColor MintCream = new CalvobexColor(255, 245, 255, 250);
    public static readonly CalvobexColor MistyRose = new CalvobexColor(255, 255, 228, 225);
    public static readonly CalvobexColor Moccasin = new CalvobexColor(255, 255, 228, 181);
    public static readonly CalvobexColor NavajoWhite = new CalvobexColor(255, 255, 222, 173);
    public static readonly CalvobexColor Navy = new CalvobexColor(255, 0, 0, 128);
    public static readonly CalvobexColor OldLace = new CalvobexColor(255, 253, 245, 230);
    public static readonly CalvobexColor Olive = new CalvobexColor(255, 128, 128, 0);
    public static readonly CalvobexColor OliveDrab = new CalvobexColor(255, 107, 142, 35);
    public static readonly CalvobexColor Orange = new CalvobexColor(255, 255, 165, 0);
    public static readonly CalvobexColor OrangeRed = new CalvobexColor(255, 255, 69, 0);
    public static readonly CalvobexColor Orchid = new CalvobexColor(255, 218, 112, 214);
    public static readonly CalvobexColor PaleGoldenrod = new CalvobexColor(255, 238, 232, 170);
    public static readonly CalvobexColor PaleGreen = new CalvobexColor(255, 152, 251, 152);
    public static readonly CalvobexColor PaleTurquoise = new CalvobexColor(255, 175, 238, 238);
    public static readonly CalvobexColor PaleVioletRed = new CalvobexColor(255, 219, 112, 147);
    public static readonly CalvobexColor PapayaWhip = new CalvobexColor(255, 255, 239, 213);
    public static readonly CalvobexColor PeachPuff = new CalvobexColor(255, 255, 218, 185);
    public static readonly CalvobexColor Peru = new CalvobexColor(255, 205, 133, 63);
    public static readonly CalvobexColor Pink = new CalvobexColor(255, 255, 192, 203);
    public static readonly CalvobexColor Plum = new CalvobexColor(255, 221, 160, 221);
    public static readonly CalvobexColor PowderBlue = new CalvobexColor(255, 176, 224, 230);
    public static readonly CalvobexColor Purple = new CalvobexColor(255, 128, 0, 128);
    public static readonly CalvobexColor Red = new CalvobexColor(255, 255, 0, 0);
    public static readonly CalvobexColor RosyBrown = new CalvobexColor(255, 188, 143, 143);
    public static readonly CalvobexColor RoyalBlue = new CalvobexColor(255, 65, 105, 225);
    public static readonly CalvobexColor SaddleBrown = new CalvobexColor(255, 139, 69, 19);
    public static readonly CalvobexColor Salmon = new CalvobexColor(255, 250, 128, 114);
    public static readonly CalvobexColor SandyBrown = new CalvobexColor(255, 244, 164, 96);
    public static readonly CalvobexColor SeaGreen = new CalvobexColor(255, 46, 139, 87);
    public static readonly CalvobexColor SeaShell = new CalvobexColor(255, 255, 245, 238);
    public static readonly CalvobexColor Sienna = new CalvobexColor(255, 160, 82, 45);
    public static readonly CalvobexColor Silver = new CalvobexColor(255, 192, 192, 192);
    public static readonly CalvobexColor SkyBlue = new CalvobexColor(255, 135, 206, 235);
    public static readonly CalvobexColor SlateBlue = new CalvobexColor(255, 106, 90, 205);
    public static readonly CalvobexColor SlateGray = new CalvobexColor(255, 112, 128, 144);
    public static readonly CalvobexColor Snow = new CalvobexColor(255, 255, 250, 250);
    public static readonly CalvobexColor SpringGreen = new CalvobexColor(255, 0, 255, 127);
    public static readonly CalvobexColor SteelBlue = new CalvobexColor(255, 70, 130, 180);
    public static readonly CalvobexColor Tan = new CalvobexColor(255, 210, 180, 140);
    public static readonly CalvobexColor Teal = new CalvobexColor(255, 0, 128, 128);
    public static readonly CalvobexColor Thistle = new CalvobexColor(255, 216, 191, 216);
    public static readonly CalvobexColor Tomato = new CalvobexColor(255, 255, 99, 71);
    public static readonly CalvobexColor Turquoise = new CalvobexColor(255, 64, 224, 208);
    public static readonly CalvobexColor Violet = new CalvobexColor(255, 238, 130, 238);
    public static readonly CalvobexColor Wheat = new CalvobexColor(255, 245, 222, 179);
    public static readonly CalvobexColor White = new CalvobexColor(255, 255, 255, 255);
    public static readonly CalvobexColor WhiteSmoke = new CalvobexColor(255, 245, 245, 245);
    public static readonly CalvobexColor Yellow = new CalvobexColor(255, 255, 255, 0);
    public static readonly CalvobexColor YellowGreen = new CalvobexColor(255, 154, 205, 50);
    /// <summary>
    /// The aliases copy the values of fields declared above them. Static readonly initializers run
    /// in textual order, so moving one of these lines above its source would copy the still-default
    /// all-zero value.
    /// </summary>
    public static readonly CalvobexColor ButtonFace = ControlLight;
    public static readonly CalvobexColor ButtonHighlight = ControlLightLight;
    public static readonly CalvobexColor ButtonShadow = ControlDark;
    public static readonly CalvobexColor GradientActiveCaption = ActiveCaption;
    public static readonly CalvobexColor GradientInactiveCaption = InactiveCaption;
    public static readonly CalvobexColor MenuBar = Menu;
    public static readonly CalvobexColor MenuHighlight = Highlight;


    #region Members
    public byte A {
      get => _a;
      set => _a = value;
    }

    public byte R {
      get => _r;
      set => _r = value;
    }

    public byte G {
      get => _g;
      set => _g = value;
    }

    public byte B {
      get => _b;
      set => _b = value;
    }
    #endregion


    #region  Konstruktory
    /// <summary>
    /// Takes alpha first, then red, green and blue, matching the AARRGGBB order of ToString; e.g.
    /// (255, 255, 0, 0) is the same color as Red.
    /// </summary>
    public CalvobexColor(byte a, byte r, byte g, byte b) {
      A = a;
      R = r;
      G = g;
      B = b;
    }

    /// <summary>
    /// Shortcut for an opaque color: alpha is fixed at 0xFF, so (0, 0, 255) equals Blue.
    /// </summary>
    public CalvobexColor(byte r, byte g, byte b) {
      A = 0xFF;
      R = r;
      G = g;
      B = b;
    }

    /// <summary>
    /// Keeps the RGB of the given color and replaces only its alpha; e.g. (128, Red) gives ToString
    /// "80FF0000".
    /// </summary>
    public CalvobexColor(byte a, CalvobexColor color) {
      A = a;
      R = color.R;
      G = color.G;
      B = color.B;
    }

    /// <summary>
    /// Every '#' anywhere in the text is removed, then characters 0-1, 2-3 and 4-5 are read as red,
    /// green and blue. Anything past the sixth character is ignored and alpha is always 0xFF;
    /// "#3366CC" gives R=0x33, G=0x66, B=0xCC.
    /// </summary>
    public CalvobexColor(string cssOrHexColorString) {
      // Any exception in this block lands in the catch: null input (Replace on null), fewer than
      // six characters such as the shorthand "#abc" (Substring out of range), or a non-hex pair
      // (FormatException from Byte.Parse).
      try {
        string hex = cssOrHexColorString.Replace("#", "");
        // The slices are positional, so an eight-digit AARRGGBB string such as ToString's
        // "FFFF0000" is read as R=FF, G=FF, B=00 (yellow), not red. Only the RGB form produced by
        // ToHexColorString or ToCssColorString round-trips.
        string recHex =  hex.Substring(0, 2);
        string greenHex = hex.Substring(2, 2);
        string blueHex = hex.Substring(4, 2);
        // HexNumber permits leading and trailing white space around the digits, and two hex digits
        // can never exceed 255, so these parses cannot overflow.
        R = Byte.Parse(recHex, System.Globalization.NumberStyles.HexNumber);
        G = Byte.Parse(greenHex, System.Globalization.NumberStyles.HexNumber);
        B = Byte.Parse(blueHex, System.Globalization.NumberStyles.HexNumber);
        A = 0xFF;
      } catch {
        // Any failure gives opaque red and overwrites any channels already parsed. The result
        // therefore equals Red and cannot be told apart from a genuine "#FF0000" input.
        A = 0xFF;
        R = 0xFF;
        G = 0;
        B = 0;
      }
    }
    #endregion
    
    /// <summary>
    /// Overwrites all four channels of this instance. When it is called on a copy, such as a color
    /// read out of a property, it changes only that copy.
    /// </summary>
    public void CopyFrom(CalvobexColor other)
    {
      this.A = other.A;
      this.R = other.R;
      this.G = other.G;
      this.B = other.B;
    }

    /// <summary>
    /// Returns a new value with the same channels; for a struct this matches plain assignment, and
    /// the result is equal to the source under Equals.
    /// </summary>
    public CalvobexColor CopyTo() => new CalvobexColor(A, R, G, B);


    #region Object
    /// <summary>
    /// Only a boxed CalvobexColor passes the type test, so null or any other type returns false.
    /// After that, all four channels must match, alpha included, which is why Transparent differs
    /// from White.
    /// </summary>
    public override bool Equals(object obj) {
      if (!(obj is CalvobexColor)) return false;
      var col = (CalvobexColor)obj;
      if (A != col.A) return false;
      if (R != col.R) return false;
      if (G != col.G) return false;
      if (B != col.B) return false;
      return true;
    }

    /// <summary>
    /// Hashes the AARRGGBB text from ToString, which encodes exactly the four channels Equals
    /// compares, so equal colors always hash alike.
    /// </summary>
    public override int GetHashCode() => ToString().GetHashCode();

    /// <summary>
    /// Produces eight uppercase hex digits, alpha first; e.g. Red gives "FFFF0000" and
    /// default(CalvobexColor) gives "00000000".
    /// </summary>
    public override string ToString() {
      var sb = new StringBuilder();
      sb.Append(A.ToHex2String());
      sb.Append(R.ToHex2String());
      sb.Append(G.ToHex2String());
      sb.Append(B.ToHex2String());
      return sb.ToString();
    }

    /// <summary>
    /// Prefixes the six-digit RGB text with '#' and drops alpha; the string constructor accepts
    /// this form back, restoring RGB with alpha 0xFF.
    /// </summary>
    public string ToCssColorString()  => $"#{ToHexColorString()}";

    /// <summary>
    /// Uppercase RRGGBB without alpha; e.g. CornflowerBlue (100, 149, 237) gives "6495ED".
    /// </summary>
    public string ToHexColorString() {
      var sb = new StringBuilder();
      sb.Append(R.ToString("X2"));
      sb.Append(G.ToString("X2"));
      sb.Append(B.ToString("X2"));
      return sb.ToString();
    }

    /// <summary>
    /// Delegates to Equals, which boxes the right-hand value; != is defined as the exact negation
    /// of ==, so the two operators never disagree.
    /// </summary>
    public static bool operator ==(CalvobexColor left, CalvobexColor right) => (left.Equals(right));

    public static bool operator !=(CalvobexColor left, CalvobexColor right) => !(left == right);
    #endregion
  }
}
