using Calvobex.GoogleMap.DataLayers;
using Calvobex.GoogleMap.DataLayers.Geometries;

#region Data Binder
internal partial class DataFeatureEventRaiser
{
    /// <summary>
    /// Creates datafeature from feature.
    /// </summary>
    /// <param name="extendedGeometry">The extended geometry.</param>
    /// <param name="id">The identifier.</param>
    /// <param name="properties">The properties.</param>
    /// <returns></returns>
    private DataFeature CreateFeature(dynamic extendedGeometry, string id, dynamic properties)
    {
        dynamic geometry = ConvertGeometry(extendedGeometry);
        if (geometry == null)
        {
            return null;
        }

        var feature = new DataFeature
        {
            Geometry = geometry,
            Id = id
        };

        try
        {
            dynamic pr = properties.properties();
            foreach (dynamic x in pr)
            {
                if (string.IsNullOrEmpty(x.Name))
                {
                    continue;
                }

                feature.Properties.Add(x.Name, x.Value);
            }
        }
        catch
        {
        }

        return feature;
    }
}
#endregion

#region Data Layer
internal partial class DataFeatureEventRaiser
{
    /// <summary>
    /// Raises the data layer add feature event.
    /// </summary>
    /// <param name="extendedGeometry">The extended geometry.</param>
    /// <param name="id">The identifier.</param>
    /// <param name="properties">The properties.</param>
    internal void RaiseDataLayerAddFeatureEvent(dynamic extendedGeometry, string id, dynamic properties)
    {
        var feature = CreateFeature(extendedGeometry, id, properties);
        if (feature == null)
        {
            return;
        }

        Features.Add(feature);
        PrimaryOverlay(feature);
    }
}
#endregion
