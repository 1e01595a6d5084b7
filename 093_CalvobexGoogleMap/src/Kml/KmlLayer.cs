/*
 * Represents a KML layer by its id, URL, options and status. It is created only inside the
 * assembly and starts as eStatusMissing whichever constructor is used. Callers can read all four.
 * Status, URL and options can be changed only from inside the assembly, and LayerId only by the
 * class itself. Reads and updates go through ojgsz.clpts with this instance.
 */
namespace Calvobex.GoogleMap.Kml
{
    public class KmlLayer
    {
        private KmlLayerOptions options;

        private string url;

        private string layerId;

        private EKmlLayerStatus status;

        public string LayerId
        {
            get => (string)ojgsz.clpts(5631632, null, this, null);
            private set => ojgsz.clpts(5631606, null, this, new object[] { value });
        }

        public EKmlLayerStatus Status
        {
            get => (EKmlLayerStatus)ojgsz.clpts(5631593, null, this, null);
            internal set => ojgsz.clpts(5631521, null, this, new object[] { value });
        }

        /// <summary>
        /// With no options supplied, a new default KmlLayerOptions is created, so the options field
        /// is not null on this path.
        /// </summary>
        internal KmlLayer(string layerId, string url)
        {
            this.options = new KmlLayerOptions();
            this.LayerId = layerId;
            // The url field is assigned directly, while LayerId and Status go through their
            // property setters.
            this.url = url;
            this.Status = EKmlLayerStatus.eStatusMissing;
        }

        public string GetUrl() => (string)ojgsz.clpts(5628451, null, this, null);

        internal void UpdateUrl(string url) => ojgsz.clpts(5631488, null, this, new object[] { url });

        /// <summary>
        /// Stores the passed options reference as is, so a null argument leaves options null.
        /// </summary>
        internal KmlLayer(string layerId, string url, KmlLayerOptions options)
        {
            this.options = options;
            this.LayerId = layerId;
            this.url = url;
            this.Status = EKmlLayerStatus.eStatusMissing;
        }

        public KmlLayerOptions GetOptions() =>
          (KmlLayerOptions)ojgsz.clpts(5631459, null, this, null);

        internal void UpdateOptions(KmlLayerOptions options) =>
          ojgsz.clpts(5631431, null, this, new object[] { options });
    }
}
