using System;
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
#pragma warning disable 1591
namespace Calvobex.GoogleMap.Features.Markers
{
	/// <summary>
	/// A char pin is a marker with 1 char only
	/// <para>The description of the marker is displayed in the infowindow that opens when the marker is hit.</para>
	/// </summary>
	public class CharPin : Marker
	{
        #region Properties

        /// <summary>
        /// The char.
        /// </summary>
		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private String m_char;
		public String Char
		{
			get => this.m_char;
            internal set => this.m_char = value;
        }

		#endregion
		#region Constructors

		#region Public

		public CharPin (Double lat, Double lng, String description, String charStr)
			: base (FeatureTypeOption.CharPin, lat, lng, description)
		{
			this.Char = String.IsNullOrEmpty (charStr) ? String.Empty : charStr;
		}

		#endregion

		#endregion
		#region Methods

		#region Public

		#region Settings

		public CharPinDisplaySettings GetDisplaySettings (DisplayModeOption displayMode)
		{
			return base.GetDisplaySettingsFor (displayMode) as CharPinDisplaySettings;
		}

		#endregion

		#endregion
		#region Private

		/// <summary>
		/// Check 2 objects for equality.
		/// </summary>
		/// <param name="obj">
		/// The other object to compare against
		/// </param>
		/// <returns>
		/// Returns true when both objects are equal, otherwise false.
		/// </returns>
		public override Boolean Equals (Object obj)
		{
			CharPin other = null;
			Boolean b = (other = (obj as CharPin)) != null;
			if (!b
				|| !base.Equals (obj)
				|| this.Char != other.Char) return false;
			return true;
		}
		public override Int32 GetHashCode ()
		{
			Int32 hc = base.GetHashCode ();
			if (this.Char != null) hc ^= this.Char.GetHashCode ();
            return hc;
		}

		#endregion

		#endregion
	}
#pragma warning restore 1591
}
