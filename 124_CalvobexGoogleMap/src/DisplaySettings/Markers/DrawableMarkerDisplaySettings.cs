using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    /// <summary>
    /// 동적으로 그려 질 수 있는 형태의 마커 정보
    /// -> FoamPin, FillPin, BallPin 등이 해당된다.
    /// 마커의 사이즈, 색 및 TextPosition 을 가지고 있다.
    /// </summary>
    public abstract class DrawableMarkerDisplaySettings : TextableMarkerDisplaySettings
    {
        /// <summary>
        /// 마커의 사이즈 설정
        /// default : S36
        /// </summary>
        public EMarkerSize Size
        {
            get { return size; }
            set { size = value; }
        }
        private EMarkerSize size;

        /// <summary>
        /// 마커의 Border 색을 설정
        /// default : Green
        /// </summary>
        public CalvobexColor BorderColor
        {
            get { return borderColor; }
            set { borderColor = value; }
        }
        private CalvobexColor borderColor;

        /// <summary>
        /// 마커의 포지션을 지정해준다.
        /// </summary>
        public EMarkerTextPosition TextPosition 
        { 
            get { return textPosition; }
            set { textPosition = value; }
        }
        private EMarkerTextPosition textPosition;

        protected DrawableMarkerDisplaySettings(EFeatureType featureType, CalvobexColor fillColor)
            : base(featureType, fillColor)
        {
            // Defaults are S36, text at the top left, and a green border.
            Size = EMarkerSize.S36;
            TextPosition = EMarkerTextPosition.LT;
            BorderColor = CalvobexColor.Green;
        }

        /// <summary>
        /// Copies only when base.CopyFrom accepts the source; the cast below depends on that check.
        /// </summary>
        public override bool CopyFrom(FeatureDisplaySettings obj)
        {
            if (!base.CopyFrom(obj)) return false;

            var ds = (DrawableMarkerDisplaySettings)obj;

            Size = ds.Size;
            TextPosition = ds.TextPosition;
            BorderColor = ds.BorderColor;
            return true;
        }

        /// <summary>
        /// Compares size, border colour and text position on top of the base fields; derived classes
        /// that override Equals decide which other fields count.
        /// </summary>
        public override bool Equals(object obj)
        {
            return !(obj is DrawableMarkerDisplaySettings ds)
                ? false
                : base.Equals(obj) && Size == ds.Size && BorderColor == ds.BorderColor && TextPosition == ds.TextPosition;
        }

        public override int GetHashCode()
        {
            // The hash feeds the marker cache file name through GetIconPath. Any field that
            // changes the drawn image must change this value, or a stale file is reused.
            return base.GetHashCode() ^ Size.GetHashCode() ^ BorderColor.GetHashCode() ^ TextPosition.GetHashCode();
        }

        public override string ToString()
        {
            return GetType().Name;
        }
    }
}
