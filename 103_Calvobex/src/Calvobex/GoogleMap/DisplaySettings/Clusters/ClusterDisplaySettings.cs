/*
 * Keeps one color per cluster size option in an array indexed by the option's integer value,
 * filled from ClusterSizeLookup defaults when constructed. Get and Set read and write one slot,
 * CopyFrom overwrites every slot from another instance, and Equals and GetHashCode work from the
 * array contents, so they follow later Set and CopyFrom calls.
 */
using System;
using System.Linq;

namespace Calvobex.GoogleMap.DisplaySettings.Clusters
{
    public class ClusterDisplaySettings
    {
        private readonly CalvobexColor[] clusterColors;

        public ClusterDisplaySettings()
        {
            // Every ClusterSizeOption cast to int must lie in 0..4, or these assignments and
            // Get/Set throw IndexOutOfRangeException.
            var clusterSizeOptionsCount = 5;
            var clusterSizeOptions = new CalvobexColor[clusterSizeOptionsCount];
            clusterSizeOptions[(int)ClusterSizeOption.Five] = ClusterSizeLookup.GetClusterColor(ClusterSizeOption.Five);
            clusterSizeOptions[(int)ClusterSizeOption.One] = ClusterSizeLookup.GetClusterColor(ClusterSizeOption.One);
            clusterSizeOptions[(int)ClusterSizeOption.Fifteen] = ClusterSizeLookup.GetClusterColor(ClusterSizeOption.Fifteen);
            clusterSizeOptions[(int)ClusterSizeOption.Twenty] = ClusterSizeLookup.GetClusterColor(ClusterSizeOption.Twenty);
            clusterSizeOptions[(int)ClusterSizeOption.Ten] = ClusterSizeLookup.GetClusterColor(ClusterSizeOption.Ten);

            clusterColors = clusterSizeOptions;
        }

        public CalvobexColor GetClusterColor(ClusterSizeOption clusterSize)
        {
            return clusterColors[(int)clusterSize];
        }

        public void SetClusterColor(ClusterSizeOption clusterSize, CalvobexColor clusterColor)
        {
            clusterColors[(int)clusterSize] = clusterColor;
        }

        public virtual void CopyFrom(object obj)
        {
            var other = obj as ClusterDisplaySettings;
            if (other == null) return;

            // Copies element by element, so this instance keeps its own array rather than sharing
            // the other's.
            for (var i = 0; i < clusterColors.Length; i++)
            {
                clusterColors[i] = other.clusterColors[i];
            }
        }

        public override bool Equals(object obj)
        {
            var other = obj as ClusterDisplaySettings;
            // SequenceEqual compares slot by slot, using CalvobexColor's default equality.
            return other != null && clusterColors.SequenceEqual(other.clusterColors);
        }

        public override int GetHashCode()
        {
            var result = 0;
            foreach (var value in clusterColors)
            {
                // XOR ignores slot order, which still gives equal instances equal hashes.
                result ^= value.GetHashCode();
            }

            return result;
        }
    }
}
