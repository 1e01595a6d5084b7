/*
 * Holds the look of a polyline on the map, which is its stroke colour, opacity and weight plus a
 * line style, on top of a base DisplaySettings built for the polyline feature type. The setters
 * limit opacity to 0.0 to 1.0 and weight to non-negative values. CopyFrom takes values only from
 * another PolylineDisplaySettings whose base part also copies, and it builds a new style object
 * instead of sharing one. GetHashCode folds the base hash, the stroke values and the style into
 * one value.
 */
namespace Calvobex.GoogleMap.DisplaySettings
{
    using System;
    using System.Diagnostics;
    using Calvobex.GoogleMap.Features;
    using Calvobex.GoogleMap.Styles;

    /// <summary>
    /// 線の見た目を設定するためのクラスです。
    /// </summary>
    public class PolylineDisplaySettings : DisplaySettings
    {
        #region フィールド

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor strokeColor;
        private double strokeOpacity;
        private int strokeWeight;
        /// <summary>
        /// The line style starts as a dashed LineDashStyle in the constructor, and CopyFrom may
        /// replace it.
        /// </summary>
        private IStyle style;

        #endregion
        #region プロパティ

        /// <summary>
        /// 線の色を設定します。
        /// </summary>
        public CalvobexColor StrokeColor
        {
            get { return this.strokeColor; }
            set { this.strokeColor = value; }
        }

        /// <summary>
        /// 線の透明度を 0 から 1 までの間で設定します。1.0 の場合は不透明になります。
        /// </summary>
        public double StrokeOpacity
        {
            get
            {
                return this.strokeOpacity;
            }
            set
            {
                // Both bounds are inclusive: 1.0 is fully opaque and is accepted, while 1.01
                // throws.
                if (value < 0 || 1 < value)
                {
                    throw new ArgumentOutOfRangeException(nameof(value), $"{nameof(value)} には 0.0 から 1.0 の間の値だけ設定できます。");
                }

                this.strokeOpacity = value;
            }
        }

        /// <summary>
        /// 線の太さを 1 以上の値で設定します。既定値は 2 です。
        /// </summary>
        public int StrokeWeight
        {
            get
            {
                return this.strokeWeight;
            }
            set
            {
                // Zero passes this check and only negative values throw, so the accepted range
                // starts at 0.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(nameof(value), $"{nameof(value)} には 0 以上の値だけ設定できます。");
                }

                this.strokeWeight = value;
            }
        }

        #endregion
        #region コンストラクタ

        public PolylineDisplaySettings()
            : base(FeatureTypeOption.Polyline)
        {
            this.StrokeColor = CalvobexColor.Red;
            this.StrokeWeight = 2;
            this.StrokeOpacity = 0.8;
            // The constructor writes the style field directly, giving each new instance its own
            // dashed LineDashStyle object.
            this.style = new LineDashStyle(DashStyleOption.Dash);
        }

        #endregion

        /// <summary>
        /// PolylineDisplaySettings の場合のみコピーします。
        /// </summary>
        public override bool CopyFrom(DisplaySettings displaySettings)
        {
            // The type test runs first, so base.CopyFrom is not called for settings of any other
            // type. When either check fails, nothing in this class is copied and false is
            // returned.
            if (displaySettings is PolylineDisplaySettings d && base.CopyFrom(displaySettings))
            {
                // Copying through the setters applies the range checks again to the source's
                // values.
                this.StrokeColor = d.StrokeColor;
                this.StrokeWeight = d.StrokeWeight;
                this.StrokeOpacity = d.StrokeOpacity;

                // A new style is built from the source's Option, so the two objects never share a
                // style instance. A source style that is neither LineDashStyle nor LineArrowStyle,
                // or is null, leaves this object's Style unchanged.
                var lineDash = d.Style as LineDashStyle;
                if (lineDash != null)
                {
                    this.Style = new LineDashStyle(lineDash.Option);
                }
                else
                {
                    var lineArrow = d.Style as LineArrowStyle;
                    if (lineArrow != null)
                    {
                        this.Style = new LineArrowStyle(lineArrow.Option);
                    }
                }

                return true;
            }

            return false;
        }

        public override int GetHashCode()
        {
            // The hashes are combined by XOR. Style must be non-null here, because its GetHashCode
            // is called directly.
            return base.GetHashCode()
                ^ this.StrokeColor.GetHashCode()
                ^ this.StrokeOpacity.GetHashCode()
                ^ this.StrokeWeight.GetHashCode()
                ^ this.Style.GetHashCode();
        }
    }
}
