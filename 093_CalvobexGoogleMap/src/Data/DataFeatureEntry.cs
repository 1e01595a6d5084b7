/*
 * Pairs a DataFeature with four numbers, which are set through the constructor and can be changed
 * later through internal setters.
 */
namespace Calvobex.GoogleMap.Data
{
  internal class DataFeatureEntry
  {
    /// <summary>
    /// Feature may be null; nothing in this class guards against that.
    /// </summary>
    private DataFeature feature = (DataFeature) null;
    private double value1;
    private double value2;
    private double value3;
    private double value4;

    internal DataFeature Feature
    {
      get
      {
        return this.feature;
      }
      set
      {
        this.feature = value;
      }
    }

    internal double Value1
    {
      get
      {
        return this.value1;
      }
      set
      {
        this.value1 = value;
      }
    }

    internal double Value2
    {
      get
      {
        return this.value2;
      }
      set
      {
        this.value2 = value;
      }
    }

    internal double Value3
    {
      get
      {
        return this.value3;
      }
      set
      {
        this.value3 = value;
      }
    }

    internal double Value4
    {
      get
      {
        return this.value4;
      }
      set
      {
        this.value4 = value;
      }
    }

    /// <summary>
    /// The arguments map in order: a to Value1, b to Value2, e to Value3 and g to Value4. No check
    /// is made on the feature or on the values.
    /// </summary>
    internal DataFeatureEntry(DataFeature feature, double a, double b, double e, double g)
    {
      this.Feature = feature;
      this.Value1 = a;
      this.Value2 = b;
      this.Value3 = e;
      this.Value4 = g;
    }
  }
}
