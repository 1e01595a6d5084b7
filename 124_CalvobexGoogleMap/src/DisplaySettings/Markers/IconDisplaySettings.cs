/*
 * Display settings for an image-based marker, adding an icon image path to the text settings. The
 * defaults are a white fill and an empty path. Equals and GetHashCode cover the path, text colour
 * and font fields but not FillColor. The hash names cached icon files, so two icons that differ
 * only in fill colour map to the same file name.
 */
using System.Drawing;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class IconDisplaySettings : TextableMarkerDisplaySettings
    {
        public string IconImagePath 
        {
            get { return iconImagePath; } 
            set { iconImagePath = value; } 
        }
        private string iconImagePath;

        public IconDisplaySettings()
            : base(EFeatureType.Icon, CalvobexColor.White)
        {
            IconImagePath = "";
        }

        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (!base.CopyFrom(displaySettings)) return false;

            // If the source passes the base checks but is not an IconDisplaySettings, this cast
            // throws InvalidCastException.
            var obj = (IconDisplaySettings)displaySettings;
            IconImagePath = obj.IconImagePath;
            return true;
        }

        /// <summary>
        /// Equality uses the path, the font settings and the text colour; fill colour is not
        /// compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            return !(obj is IconDisplaySettings ds) 
                ? false 
                : IconImagePath == ds.IconImagePath 
                    && TextFontSize == ds.TextFontSize 
                    && TextFontStyle == ds.TextFontStyle 
                    && TextFontFamily == ds.TextFontFamily
                    && TextColor == ds.TextColor;
        }

        public override int GetHashCode()
        {
            // A null path hashes as an empty string, so null and "" give the same hash. A null
            // TextFontFamily still throws NullReferenceException here.
            return (IconImagePath ?? "").GetHashCode()
                ^ TextFontSize.GetHashCode()
                ^ TextFontStyle.GetHashCode()
                ^ TextFontFamily.GetHashCode()
                ^ TextColor.GetHashCode();
        }

        public override string ToString()
        {
            return $"{nameof(IconDisplaySettings)}({IconImagePath})";
        }
    }
}
