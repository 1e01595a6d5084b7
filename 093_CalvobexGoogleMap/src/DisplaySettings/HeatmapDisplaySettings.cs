/*
 * Holds the look of a heatmap layer: an ordered list of gradient colors, a point radius and an
 * opacity, on top of the shared settings created with the FtHeatmap type. A new instance has an
 * empty gradient list, full opacity and the default radius. CopyFrom and Equals run the base
 * version first, then handle these three values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.GoogleData;

namespace Calvobex.GoogleMap.DisplaySettings
{
    public class HeatmapDisplaySettings : FeatureDisplaySettings
    {
        /// <summary>Radius of influence of each point in pixels, until one is set.</summary>
        private const double DefaulttRadius = 10;
        private double _radius;
        private double _opacity;

       
        public List<Rgba> Gradients { get; private set; }

        public double Radius
        {
            get { return _radius; }
            set { _radius = value; }
        }

        public double Opacity
        {
            get { return _opacity; }
            set { _opacity = value; }
        }

        public HeatmapDisplaySettings() : base(EFeatureType.FtHeatmap)
        {
            Gradients = new List<Rgba>();
            _opacity = OpacityMax;
            _radius = DefaulttRadius;
        }

        /// <summary>
        /// Empties only the gradient list; radius and opacity keep their values.
        /// </summary>
        public void Clear()
        {
            this.Gradients.Clear();
        }

        public override bool CopyFrom(FeatureDisplaySettings displaySettings)
        {
            if (base.CopyFrom(displaySettings) != true)
                return false;

            if (displaySettings is HeatmapDisplaySettings heatmapDisplaySettings)
            {
                // A new list is built, so later edits to the source's gradient list do not show up
                // here.
                Gradients = new List<GoogleData.Rgba>(heatmapDisplaySettings.Gradients);
                _radius = heatmapDisplaySettings.Radius;
                _opacity = heatmapDisplaySettings.Opacity;
            }
            else
                return false;

            return true;
        }

        public override bool Equals(object obj)
        {
            if (base.Equals(obj) != true)
                return false;

            // SequenceEqual makes gradient order count, so the same colors in another order are
            // unequal.
            if (obj is HeatmapDisplaySettings heatmapDisplaySettings && Gradients.SequenceEqual(heatmapDisplaySettings.Gradients) && Radius == heatmapDisplaySettings.Radius
                && Opacity == heatmapDisplaySettings.Opacity)
                return true;

            return false;
        }

        public override int GetHashCode()
        {
            return _opacity.GetHashCode();
        }

        /// <summary>
        /// Radius, opacity and gradients are left out of this text.
        /// </summary>
        public override string ToString()
        {
            return "Heatmap " + base.ToString();
        }
    }
}
