using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.JavaScript;
using System.Reflection;

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// PortableFeature     (Class)
    /// </summary>
    public abstract class PortableFeature : Feature
    {
        #region Properties

        #region Inspectable

        private bool inspectable;
        /// <summary>
        /// Gets the inspectable.
        /// </summary>
        /// <value>
        /// The inspectable.
        /// </value>
        public bool Inspectable { get => inspectable; internal set { inspectable = value; } }

        #endregion

        #region Clickable

        private bool clickable;
        /// <summary>
        /// clickable
        /// </summary>
        /// <value>
        ///   <c>true</c> if clickable; otherwise, <c>false</c>.
        /// </value>
        public bool Clickable { get => clickable; internal set => clickable = value; }

        #endregion

        #region DoubleClickable
        private bool doubleClickable;

        /// <summary>
        /// doubleclickable
        /// </summary>
        /// <value>
        ///   <c>true</c> if double clickable; otherwise, <c>false</c>.
        /// </value>
        public bool DoubleClickable { get => doubleClickable; internal set => doubleClickable = value; }

        #endregion

        #region Draggable
        private bool draggable;
        /// <summary>
        /// Gets or sets a value indicating whether draggable
        /// </summary>
        /// <value>
        ///   <c>true</c> if draggable; otherwise, <c>false</c>.
        /// </value>
        public bool Draggable { get => draggable; internal set { draggable = value; } }

        #endregion

        #region ZIndex
        private int zIndex;
        /// <summary>
        /// Gets or sets the z index.
        /// </summary>
        /// <value>
        /// The z index.
        /// </value>
        public int ZIndex { get => zIndex; internal set { zIndex = value; } }

        #endregion

        #endregion

        #region Ctors

        protected PortableFeature(EFeatureType type) : base(type)
        {
            // Defaults: inspectable, clickable and double-clickable on, dragging off, z-index 0.
            Inspectable = true;

            Clickable = true;
            ZIndex = 0;
            Draggable = false;
            DoubleClickable = true;
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Subclasses override this with the same pattern, so this form applies only where a
        /// subclass does not replace it.
        /// </summary>
        public override bool Equals(object obj)
            => ((GetType().GetMethod(MethodBase.GetCurrentMethod().Name).
                    DeclaringType.IsInstanceOfType(obj)) && obj.ToString() == ToString());

        public override int GetHashCode() => ToString().GetHashCode();

        /// <summary>
        /// Only the type takes part in the text, so two features of one type compare equal here
        /// when a subclass relies on this.
        /// </summary>
        public override string ToString() => this.StringConstructor(false, nameof(Feature.Type));

        #endregion
    }
}
