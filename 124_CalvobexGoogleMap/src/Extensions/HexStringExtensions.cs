/*
 * Formats numbers as fixed-width uppercase hexadecimal: a byte as two digits (10 gives "0A") and
 * an int as eight (255 gives "000000FF", -1 gives "FFFFFFFF").
 */
using System.Text;

namespace Calvobex.GoogleMap.Extensions {
  public static class HexStringExtensions {
    public static string ToHex2String(this byte value) {
      StringBuilder sb = new StringBuilder();
      sb.Append(value.ToString("X2"));
      return sb.ToString();
    }

    public static string ToHex8String(this int value) {
      StringBuilder sb = new StringBuilder();
      sb.Append(value.ToString("X8"));
      return sb.ToString();
    }
  }
}
