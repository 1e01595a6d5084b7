/*
 * Base for per-feature display settings: it fixes the feature type at construction and defines
 * equality, hashing, text and copying purely in terms of that type. It also publishes shared range
 * constants for opacity and stroke weight.
 */
using System.Text;
using Calvobex.GoogleMap.Features;

namespace Calvobex.GoogleMap.DisplaySettings {
  public abstract class FeatureDisplaySettings {


    #region GLOBALS:
    /// <summary>
    /// Opacity runs from 0 to 1 with 0.5 as default, and stroke weight from 0 to 24 with 2 as
    /// default; nothing in this class checks values against these bounds.
    /// </summary>
    public static readonly double OpacityMin = 0;
    public static readonly double OpacityMax = 1;
    public static readonly double OpacityDefault = 0.5;
    public static readonly string OpacityName = "Opacity";
    public static readonly int StrokeWeightMin = 0;
    public static readonly int StrokeWeightMax = 24;
    public static readonly int StrokeWeightDefault = 2;
    #endregion GLOBALS


    #region ZÁKLAD:
    public EFeatureType FeatureType { get; private set; }
    #endregion ZÁKLAD


    #region KONSTRUKTORY:
    protected FeatureDisplaySettings(EFeatureType featureType) {
      this.FeatureType = featureType;
    }

    /// <summary>Jako parametr si vezmi jakýkoli potomek.</summary>
    public virtual bool CopyFrom(FeatureDisplaySettings other) {
      // Copies nothing itself, since FeatureType cannot change after construction; it returns
      // false for null or a different feature type and true otherwise.
      if (null == other) return false;
      if (FeatureType != other.FeatureType) return false;
      return true;
    }
    #endregion KONSTRUKTORY


    #region PŘEPSÁNÍ DEFAULTNÍ FUNKCIONALITY:
    /// <summary>
    /// Compares FeatureType only, so instances of different derived classes with the same feature
    /// type count as equal here; GetHashCode hashes the enum name, keeping equal objects on equal
    /// hashes.
    /// </summary>
    public override bool Equals(object obj) {
      if (!(obj is FeatureDisplaySettings)) return false;
      if (this.FeatureType != ((FeatureDisplaySettings)obj).FeatureType) return false;
      return true;
    }

    public override int GetHashCode() {
      var sb = new StringBuilder();
      sb.Append(this.FeatureType.ToString());
      return sb.ToString().GetHashCode();
    }

    public override string ToString() {
      var sb = new StringBuilder();
      sb.Append("FeatureType:");
      sb.Append(this.FeatureType.ToString());
      return sb.ToString();
    }
    #endregion PŘEPSÁNÍ DEFAULTNÍ FUNKCIONALITY
  }
}
