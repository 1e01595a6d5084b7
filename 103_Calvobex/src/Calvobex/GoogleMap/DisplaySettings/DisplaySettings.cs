using Calvobex.GoogleMap.Features;

namespace Calvobex.GoogleMap.DisplaySettings
{
    /// <summary>
    /// Abstract base class for storing and retrieving display settings
    /// used to control the appearance of Google Map features via JavaScript.
    /// </summary>
    public abstract class DisplaySettings
    {
        #region Private and Internal Fields

        internal const int DefaultZIndex = 6;
        internal const int MaxZIndex = 200;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the DisplaySettings class
        /// </summary>
        /// <param name="featureType">FeatureTypeOption indicating settings feature type for this object</param>
        protected DisplaySettings(FeatureTypeOption featureType)
        {
            // The tag is fixed at construction. The private setter means only this class can
            // change it, and none of the shown code does.
            FeatureType = featureType;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the type tag of the settings object.
        /// </summary>
        public FeatureTypeOption FeatureType { get; private set; }

        #endregion

        #region Methods (Copied From, Equals, GetHashCode)

        /// <summary>
        /// Copies the values from the specified DisplaySettings object into this object.
        /// This base implementation only verifies that the settings objects are of the same type.
        /// </summary>
        /// <param name="other">The object containing the display settings to copy.</param>
        /// <returns>True if values were copied successfully, otherwise false.</returns>
        /// <remarks>
        ///  <para>
        /// This base method verifies that the provided DisplaySettings are of the correct settings type;
        /// however, it is meant to be overridden by derived classes to handle the copy of the 
        /// specific settings properties provided by those derived DisplaySettings classes.
        /// </para>
        /// </remarks>
        public virtual bool CopyFrom(DisplaySettings other)
        {
            // A null source is a failed copy, not an exception. Derived overrides rely on this
            // false result.
            if (other == null)
            {
                return false;
            }

            // This reports only whether the tags match; no fields are copied here. A derived
            // override must call this and then copy its own fields.
            return (this.FeatureType == other.FeatureType);
        }

        /// <summary>
        /// Returns a value indicating whether this instance is equal to a specified object.
        /// This base implementation compares the FeatureType property.
        /// </summary>
        public override bool Equals(object obj)
        {
            // This accepts any DisplaySettings subclass. Derived overrides must add their own type
            // check before comparing extra fields.
            if (obj == null || !(obj is DisplaySettings other))
            {
                return false;
            }

            // Compare the base property
            return (this.FeatureType == other.FeatureType);
        }

        /// <summary>
        /// Returns the hash code for this instance.
        /// </summary>
        public override int GetHashCode()
        {
            // Base hash code generation on its own properties
            return FeatureType.GetHashCode();
        }
        #endregion
    }
}
