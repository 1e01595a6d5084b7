using System.Windows;
using Calvobex.GoogleMap.GeoData;

/// <summary>
/// Mouse event data in relation to a feature of a layer.
/// </summary>
internal class FeatureMouseEventData : MouseEventData
{
    /// <summary>
    /// Internal and outside any namespace, this only carries data inside the assembly; the base
    /// constructor stores position and location before layerId and featureIndex are set here.
    /// </summary>
    private string layerId;
    private int featureIndex;

    /// <summary>
    /// Gets or sets the layer ID of the mouse event.
    /// </summary>
    public string LayerId
    {
        get { return this.layerId; }
        set { this.layerId = value; }
    }

    /// <summary>
    /// Gets or sets the feature index of the mouse event.
    /// </summary>
    public int FeatureIndex
    {
        get { return this.featureIndex; }
        set { this.featureIndex = value; }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="FeatureMouseEventData"/> class.
    /// </summary>
    /// <param name="layerId">The layer ID of the mouse event.</param>
    /// <param name="featureIndex">The feature index of the mouse event.</param>
    /// <param name="position">The position of the cursor in the control</param>
    /// <param name="location">The global latitude/longitude location, where the event occurred.</param>
    public FeatureMouseEventData(string layerId, int featureIndex, Point position, LatLng location)
        : base(position, location)
    {
        // Assigned through the setters after the base constructor has run, so base state is
        // complete by the time these are set.
        this.LayerId = layerId;
        this.FeatureIndex = featureIndex;
    }
}
