using System;
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.GeoData;
#pragma warning disable 1591
namespace Calvobex.GoogleMap.Features
{
	/// <remarks>For performance reasons the bounds property is not immutable, i.e. the bounds of an existing rectangle can be changed. </remarks>
	public class Rectangle : PortableFeature
	{
		#region Properties

		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private Boolean m_editable;
		public Boolean Editable
		{
			get => this.m_editable;
            internal set => this.m_editable = value;
        }

		/// <summary>
		/// The bounds belonging to this rectangle.
		/// </summary>
		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private LatLngBounds m_bounds;
		public LatLngBounds Bounds
		{
			get => this.m_bounds;
            internal set => this.m_bounds = value;
        }

		#endregion
		#region Constructors

		#region Public

		public Rectangle (LatLngBounds bounds)
			: base (FeatureTypeOption.Rectangle)
		{
			this.Bounds = bounds;
		}

		#endregion

		#endregion
		#region Methods

		#region Public

		#region Settings

		public RectangleDisplaySettings GetDisplaySettings (DisplayModeOption displayMode)
		{
			return base.GetDisplaySettingsFor (displayMode) as RectangleDisplaySettings;
		}

		#endregion

		#endregion
		#region Private

		/// <summary>
		/// Check 2 rectangles for equality.
		/// </summary>
		/// <param name="obj">
		/// The other object to compare against
		/// </param>
		/// <returns>
		/// Returns true when the are equal, otherwise false.
		/// </returns>
		public override Boolean Equals (Object obj)
		{
			Rectangle other = null;
			Boolean b = (other = (obj as Rectangle)) != null;
			if (
				!b
				|| !base.Equals (obj)
				|| this.Editable != other.Editable
				|| (this.Bounds == null ? other.Bounds != null : !this.Bounds.Equals (other.Bounds))) return false;
			return true;
		}
		public override Int32 GetHashCode ()
		{
			Int32 hc = base.GetHashCode () ^ this.Editable.GetHashCode ();
			if (this.Bounds != null) hc ^= this.Bounds.GetHashCode ();
            return hc;
		}

		#endregion

		#endregion
	}
#pragma warning restore 1591
}
