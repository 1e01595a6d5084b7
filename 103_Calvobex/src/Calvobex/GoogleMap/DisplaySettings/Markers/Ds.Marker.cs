/*
 * These settings classes hold how screen markers look: fill colour and feature type go to the base
 * class, and each class adds its own pin, colour and text options with fixed defaults set in its
 * constructor. CopyFrom overrides first run the base copy, then copy their own values only if that
 * succeeds and the source has the same type. Equals, GetHashCode and DescribeSettings in the
 * drawable base extend the base results with size, border colour and text position, and subclasses
 * supply drawing and draw order.
 */
using Calvobex.GoogleMap.Features;
using System;
using System.Drawing;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class CharPinDisplaySettings : MarkerDisplaySettings
    {
        #region Properties

        public Features.Markers.PinStyleOption PinStyle { get; set; }
        public CalvobexColor CharColor { get; set; }
        public CalvobexColor StarFillColor { get; set; }
        
        #endregion

        /// <summary>
        /// Registers the settings as ScreenCharPin with a red fill; the pin starts classic, with
        /// black character and yellow star fill.
        /// </summary>
        public CharPinDisplaySettings() : base(FeatureTypeOption.ScreenCharPin, CalvobexColor.Red)
        {

            PinStyle = Features.Markers.PinStyleOption.Classic;
            CharColor = CalvobexColor.Black;
            StarFillColor = CalvobexColor.Yellow;
        }

        public override int GetHashCode()
        {
            // XORs the base hash with each of the three pin values, so changing any of them
            // usually changes the result.
            return base.GetHashCode() ^ PinStyle.GetHashCode() ^ CharColor.GetHashCode() ^ StarFillColor.GetHashCode();
        }
    }

    public class DotPinDisplaySettings : MarkerDisplaySettings
    {
        #region Properties

        public Features.Markers.PinStyleOption PinStyle { get; set; }
        public CalvobexColor DotColor { get; set; }
        public CalvobexColor StarFillColor { get; set; }

        #endregion

        /// <summary>
        /// Registers as ScreenDotPin with an orange fill and otherwise the same defaults as the
        /// character pin, but with a black dot.
        /// </summary>
        public DotPinDisplaySettings() : base(FeatureTypeOption.ScreenDotPin, CalvobexColor.Orange)
        {

            PinStyle = Features.Markers.PinStyleOption.Classic;
            DotColor = CalvobexColor.Black;
            StarFillColor = CalvobexColor.Yellow;
        }

        public override bool CopyFrom(DisplaySettings displaySettings)
        {
            var settings = displaySettings as DotPinDisplaySettings;
            // base.CopyFrom runs before the type check, so for a source of another type whatever
            // the base copies stays copied and false is returned.
            if (base.CopyFrom(displaySettings) && settings != null)
            {
                PinStyle = settings.PinStyle;
                DotColor = settings.DotColor;
                StarFillColor = settings.StarFillColor;
                return true;
            }

            return false;
        }
    }

    public abstract class DrawableMarkerDisplaySettings : TextableMarkerDisplaySettings
    {
        #region Properties

        public MarkerSizeOption Size { get; set; }
        public CalvobexColor BorderColor { get; set; }
        public MarkerTextPositionOption TextPosition { get; set; }
        
        #endregion

        protected DrawableMarkerDisplaySettings(FeatureTypeOption featureType, CalvobexColor fillColor) : base(featureType, fillColor)
        {
            Size = MarkerSizeOption.Small;
            BorderColor = CalvobexColor.Green;
            TextPosition = MarkerTextPositionOption.Left;
        }

        public override bool CopyFrom(DisplaySettings obj)
        {
            var settings = obj as DrawableMarkerDisplaySettings;
            if (base.CopyFrom(obj) && settings != null)
            {
                Size = settings.Size;
                BorderColor = settings.BorderColor;
                TextPosition = settings.TextPosition;
                return true;
            }

            return false;
        }

        public override bool Equals(object obj)
        {
            DrawableMarkerDisplaySettings another = obj as DrawableMarkerDisplaySettings;
            // The cast fails for null or unrelated types, which makes Equals false before the base
            // comparison runs.
            return another != null && base.Equals(obj) && Size == another.Size && BorderColor.Equals(another.BorderColor) && TextPosition == another.TextPosition;
        }

        public override int GetHashCode()
        {
            // Uses the same fields as Equals, so equal settings give equal hashes.
            return base.GetHashCode() ^ Size.GetHashCode() ^ BorderColor.GetHashCode() ^ TextPosition.GetHashCode();
        }

        /// <summary>
        /// Concatenates, without separators, the base text, border colour with transparency, size
        /// text and numeric text position; reordering the appends changes the description.
        /// </summary>
        internal override string DescribeSettings()
        {
            var builder = new System.Text.StringBuilder();
            builder.Append(base.DescribeSettings());
            builder.Append(BorderColor.ToHTMLColorWithTransparency());
            builder.Append(MarkerSizeExtensions.ToSizeText(Size));
            builder.Append(ValueFormatting.ToText((int)TextPosition));
            return builder.ToString();
        }

        internal abstract void Draw(Graphics g);
        internal abstract int GetDrawOrder();
    }
}
