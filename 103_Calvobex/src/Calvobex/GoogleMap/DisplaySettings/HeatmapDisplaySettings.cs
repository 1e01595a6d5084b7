/*
 * Holds heatmap layer display settings: a colour gradient list, a radius and an opacity, whose
 * setters replace out-of-range input with values from ValueProvider.iqr. CopyFrom and Equals first
 * defer to the base class and then handle these three values, rebuilding each copied Rgba through
 * its constructor.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

using Calvobex.GoogleMap.Features;
using Mapping.GoogleMap.GoogleData;

namespace Calvobex.GoogleMap.DisplaySettings {
	public class HeatmapDisplaySettings : DisplaySettings {
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private List<Rgba> gradient;
		private double radius;
		private double opacity;

		public List<Rgba> Gradient {
			get {
				return this.gradient;
			}
			private set {
				this.gradient = value;
			}
		}

		public double Radius {
			get {
				return this.radius;
			}
			set {
				// Input below iqr(4) is not stored; the radius falls back to the iqr(10) value the
				// constructor also uses.
				if (value < ValueProvider.iqr(4)) {
					this.radius = ValueProvider.iqr(10);
					return;
				}
				this.radius = value;
			}
		}

		public double Opacity {
			get {
				return this.opacity;
			}
			set {
				// Input below iqr(4) or above iqr(2) resets opacity to iqr(2), which is also its
				// constructor default.
				if (value < ValueProvider.iqr(4) || value > ValueProvider.iqr(2)) {
					this.opacity = ValueProvider.iqr(2);
					return;
				}
				this.opacity = value;
			}
		}

		public HeatmapDisplaySettings()
			: base(FeatureTypeOption.HeatmapLayer) {
			this.Gradient = new List<Rgba>();
			// The fields are assigned directly, so the setter checks are skipped here.
			this.opacity = ValueProvider.iqr(2);
			this.radius = ValueProvider.iqr(10);
		}

		public override bool CopyFrom(DisplaySettings displaySettings) {
			HeatmapDisplaySettings hls = displaySettings as HeatmapDisplaySettings;
			if (hls == null) return false;
			if (!base.CopyFrom(displaySettings)) return false;

			// Clearing keeps this list instance while replacing its contents. Assigning through
			// Radius and Opacity applies their setter checks again.
			this.Gradient.Clear();
			foreach (Rgba item in hls.Gradient)
				this.Gradient.Add(new Rgba(item));
			this.Radius = hls.Radius;
			this.Opacity = hls.Opacity;

			return true;
		}

		public override bool Equals(object obj) {
			HeatmapDisplaySettings cls = obj as HeatmapDisplaySettings;
			if (cls == null) return false;
			if (!base.Equals(obj)) return false;
			// SequenceEqual compares item by item, so the same colours in a different order are
			// not equal.
			if (!this.Gradient.SequenceEqual(cls.Gradient)) return false;
			if (this.Radius != cls.Radius) return false;
			if (this.Opacity != cls.Opacity) return false;

			return true;
		}
	}
}
