/*
 * Holds an X/Y pair of doubles with value equality: Equals and == compare both coordinates
 * exactly, and the hash code comes from the same text ToString builds.
 */
using System;
using System.Text;

namespace Calvobex.GoogleMap.CalvobexData {

  /// <summary>
  /// Pair of double coordinates. Being a struct, it is copied on assignment, just like
  /// CalvobexColor.
  /// </summary>
  public struct CalvobexPoint {
    private double _x, _y;

    public double X {
      get => _x;
      set => _x = value;
    }

    public double Y {
      get => _y;
      set => _y = value;
    }


    #region Konstruktory
    public CalvobexPoint(double x, double y) {
      X = x;
      Y = y;
    }
    #endregion


    #region Object
    public override bool Equals(object obj) {
      if (!(obj is CalvobexPoint)) return false;
      var pt = (CalvobexPoint)obj;
      if (X != pt.X) return false;
      if (Y != pt.Y) return false;
      return true;
    }

    public override int GetHashCode() => ToString().GetHashCode();

    /// <summary>
    /// Builds "x:&lt;X&gt;;y:&lt;Y&gt;" using the current culture's number format, so (1.5, 2)
    /// gives "x:1.5;y:2" under a decimal-point culture and "x:1,5;y:2" under a decimal-comma
    /// culture.
    /// </summary>
    public override string ToString() {
      var sb = new StringBuilder();
      sb.Append("x:");
      sb.Append(X);
      sb.Append(";y:");
      sb.Append(Y);
      return sb.ToString();
    }

    public static bool operator ==(CalvobexPoint left, CalvobexPoint right) => (left.Equals(right));

    public static bool operator !=(CalvobexPoint left, CalvobexPoint right) => !(left == right);
    #endregion
  }
}
