using Calvobex.GoogleMap.Kml.Data;
using System.Diagnostics;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Kml
{
    /// <summary>
    /// Represents a kml/kmz layer on a map.
    /// </summary>
    public class KmlLayer
    {
        /// <summary>
        /// The KmlLayerCollection the layer belongs to.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private KmlLayerCollection __kmlLayers;
        
        /// <summary>
        /// The LayerId of the layer in the KmlLayerCollection.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string __layerId;
        
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string __url;
        
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private KmlLayerOptions __options;
        
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private KmlLayerStatusOption __status;
        
        internal KmlLayerCollection Collection
        {
            get { return __kmlLayers; }
            private set { __kmlLayers = value; }
        }
        
        internal string LayerId
        {
            get { return __layerId; }
            private set { __layerId = value; }
        }
        
        internal string Url
        {
            get { return __url; }
            set { __url = value; }
        }
        
        internal KmlLayerOptions Options
        {
            get { return __options; }
            private set { __options = value; }
        }
        
        public KmlLayerStatusOption Status
        {
            get { return __status; }
            internal set { __status = value; }
        }
        
        internal KmlLayer(KmlLayerCollection kmlLayers,
                        string layerId,
                        string url)
        {
            this.Collection = kmlLayers;
            this.LayerId = layerId;
            this.Url = url;

            // A layer built without options gets default options and starts in the Unknown status.
            this.Options = new KmlLayerOptions();
            this.Status = KmlLayerStatusOption.Unknown;
        }
        
        internal KmlLayer(KmlLayerCollection kmlLayers,
                        string layerId,
                        string url,
                        KmlLayerOptions options
            )
        {
            this.Collection = kmlLayers;
            this.LayerId = layerId;
            this.Url = url;

            // The options are copied, so later edits to the caller's object do not alter this
            // layer without a notification.
            this.Options = new KmlLayerOptions(options);
        }

        /// <summary>
        /// Gets the LayerId of the layer in the layers collection.
        /// </summary>
        public string GetLayerId()
        {
            return LayerId;
        }
        
        /// <summary>
        /// Sets the url of the layer.
        /// </summary>
        public void SetUrl(string url)
        {
            // A null or empty url is ignored, so the layer keeps its current source.
            if (string.IsNullOrEmpty(url))
                return;
            
            // The change is made through the collection under this layer's LayerId rather than by
            // writing Url directly.
            KmlLayerCollectionExtensions.UpdateLayer(Collection, LayerId, url);
        }
        
        /// <summary>
        /// Sets the options of the KmlLayer.
        /// </summary>
        /// <param name="options">The options to change to.</param>
        public void SetOptions(KmlLayerOptions options)
        {
            // A null argument is ignored; the options stay as they were and no notification is
            // raised.
            if (options == null)
                return;
            
            // The values are copied into the existing options instance rather than replacing it,
            // and the notification is only sent after the copy is done.
            KmlLayerHelpers.CopyFrom(this.Options, options);
        
            KmlLayerHelpers.NotifyLayerChanged(this);
        }
        
        /// <summary>
        /// Gets the layer options data.
        /// </summary>
        public KmlLayerOptions GetOptions()
        {
            // This returns a copy, so edits to the result do not reach the layer; changes must go
            // through SetOptions so that the change notification is raised.
            return new KmlLayerOptions(Options);
        }
        
        /// <summary>
        /// Gets the metadata of the layer.
        /// </summary>
        public async Task<KmlLayerMetadata> GetMetadataAsync()
        {
            KmlLayerMetadata metadata = null;

            // Any exception from the helper is not caught here and reaches the caller.
            metadata = await KmlLayerHelpers.GetMetadataAsync(this);

            return metadata;
        }
    }
}
