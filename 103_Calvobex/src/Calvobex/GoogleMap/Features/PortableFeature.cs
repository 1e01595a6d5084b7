/*
 * Abstract base for features that add four interaction flags (inspectable, clickable,
 * double-clickable, draggable) and a z-index on top of Feature. Subclasses such as Rectangle pass
 * their feature type through the protected constructor, which hands it to Feature and seeds the
 * four flags from GmxDefaultValues. Every setter is internal, so code outside the assembly can
 * read these values but never change them.
 */
using System;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Features
{
#pragma warning disable CS1591 // Missing XML comment for publicly visible type or member
    public abstract class PortableFeature : Feature
	{
		#region Properties

		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private Boolean m_inspectable;
		public Boolean Inspectable
		{
			get => this.m_inspectable;
            internal set => this.m_inspectable = value;
        }

		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private Boolean m_clickable;
		public Boolean Clickable
		{
			get => this.m_clickable;
            internal set => this.m_clickable = value;
        }

		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private Boolean m_doubleClickable;
		public Boolean DoubleClickable
		{
			get => this.m_doubleClickable;
            internal set => this.m_doubleClickable = value;
        }

		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private Boolean m_draggable;
		public Boolean Draggable
		{
			get => this.m_draggable;
            internal set => this.m_draggable = value;
        }

		/// <summary>
		/// The constructor does not assign this, so it stays at the Int32 default of 0 until code
		/// in the assembly sets it.
		/// </summary>
		[DebuggerBrowsable (DebuggerBrowsableState.Never)] private Int32 m_zIndex;
		public Int32 ZIndex
		{
			get => this.m_zIndex;
            internal set => this.m_zIndex = value;
        }

		#endregion
		#region Constructors

		#region Internal

		protected PortableFeature (FeatureTypeOption featureType)
			: base (featureType)
		{
			this.Inspectable = GmxDefaultValues.FeatureInspectable;
			this.Clickable = GmxDefaultValues.FeatureClickable;
			this.DoubleClickable = GmxDefaultValues.FeatureDoubleClickable;
			this.Draggable = GmxDefaultValues.FeatureDraggable;
		}

		#endregion

		#endregion
	}
#pragma warning restore CS1591 // Missing XML comment for publicly visible type or member
}
