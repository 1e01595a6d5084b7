using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    /// <summary>
    /// 마커에 대한 기본 정보
    /// </summary>
    public abstract class MarkerDisplaySettings : FeatureDisplaySettings
    {
        /// <summary>
        /// 마커의 채움 색을 설정
        /// </summary>
        public CalvobexColor FillColor 
        { 
            // Fill colour shared by all marker kinds; each subclass supplies its own default
            // through the constructor.
            get { return fillColor; } 
            set { fillColor = value; } 
        }
        private CalvobexColor fillColor;

        protected MarkerDisplaySettings(EFeatureType featureType, CalvobexColor fillColor)
            : base(featureType)
        { 
            FillColor = fillColor;
        }

        /// <summary>
        /// Returns false when the base class rejects the source; the cast below is done only after
        /// that check.
        /// </summary>
        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (!base.CopyFrom(displaySettings)) return false;

            var ds = (MarkerDisplaySettings)displaySettings;
            FillColor = ds.FillColor;
            return true;
        }

        public override bool Equals(object obj)
        {
            // Equal when the feature types and fill colours match; derived classes add their own
            // fields to the comparison.
            return !(obj is MarkerDisplaySettings ds) ? false : base.Equals(obj) && FillColor == ds.FillColor;
        }

        public override int GetHashCode()
        {
            // Combined by XOR with the base hash, so derived hashes build on it.
            return base.GetHashCode() ^ FillColor.GetHashCode();
        }

        public override string ToString()
        {
            return GetType().Name;
        }
    }
}
