/*
 * Base settings for markers that carry a text label: font family, size, style and colour. The
 * defaults are Gulim at size 12, regular style and blue text. CopyFrom, Equals and GetHashCode
 * each call the base version first and then add the four text fields, so subclasses that chain to
 * them pick these fields up.
 */
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public abstract class TextableMarkerDisplaySettings : MarkerDisplaySettings
    {
        /// <summary>
        /// Limits and default for the font size. The TextFontSize setter does not clamp, so keeping
        /// it between 6 and 20 is up to callers.
        /// </summary>
        internal static readonly int FontSizeMin = 6;
        internal static readonly int FontSizeMax = 20;
        internal static readonly int FontSizeDefault = 12;

        /// <summary> Gets or sets the text font family name. </summary> 
        /// <value> 글꼴 Family 이름. 문자열 </value> 
        public string TextFontFamily 
        {
            get { return textFontFamily; }
            set { textFontFamily = value; }
        }
        private string textFontFamily;

        /// <summary> Gets or sets the size of the text font. </summary>
        public int TextFontSize
        {
            get { return textFontSize; }
            set { textFontSize = value; }
        }
        private int textFontSize;

        /// <summary> 글꼴 Style. </summary>
        /// <value> 글꼴 Style 이름. </value>
        public ECalvobexFontStyle TextFontStyle
        {
            get { return textFontStyle; }
            set { textFontStyle = value; }
        }
        private ECalvobexFontStyle textFontStyle;

        /// <summary> Gets the color of the text. </summary>
        /// <remarks> 글씨 색 (default: Blue) </remarks> 
        public CalvobexColor TextColor
        {
            get { return textColor; }
            set { textColor = value; }
        }
        private CalvobexColor textColor;


        protected TextableMarkerDisplaySettings(EFeatureType featureType, CalvobexColor fillColor)
            : base(featureType, fillColor)
        {
            TextFontFamily = "Gulim";
            TextFontSize = FontSizeDefault;
            TextFontStyle = ECalvobexFontStyle.Regular;
            TextColor = CalvobexColor.Blue;
        }

        public override bool CopyFrom(FeatureDisplaySettings obj)
        {
            if (!base.CopyFrom(obj)) return false;

            // If obj passes the base checks but is not a TextableMarkerDisplaySettings, this cast
            // throws InvalidCastException.
            var ds = (TextableMarkerDisplaySettings)obj;
            TextFontFamily = ds.TextFontFamily;
            TextFontSize = ds.TextFontSize;
            TextFontStyle = ds.TextFontStyle;
            TextColor = ds.TextColor;

            return true;
        }

        public override bool Equals(object obj)
        {
            // Returns false for null or for any object that is not a
            // TextableMarkerDisplaySettings, since the is pattern fails for both.
            return !(obj is TextableMarkerDisplaySettings ds) 
                ? false
                : base.Equals(obj)
                    && TextFontFamily == ds.TextFontFamily
                    && TextFontSize == ds.TextFontSize
                    && TextFontStyle == ds.TextFontStyle
                    && TextColor == ds.TextColor;
        }

        public override int GetHashCode()
        {
            // XOR-combines the base hash with the text fields. TextFontFamily must not be null
            // here, or GetHashCode throws NullReferenceException.
            return base.GetHashCode()
                ^ TextFontFamily.GetHashCode()
                ^ TextFontSize.GetHashCode()
                ^ TextFontStyle.GetHashCode()
                ^ TextColor.GetHashCode();
        }

        public override string ToString()
        {
            return GetType().Name;
        }
    }
}
