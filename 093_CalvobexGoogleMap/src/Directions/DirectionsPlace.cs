/*
 * Abstract WebMessage base for directions places that records the EDirectionsPlaceType its
 * subclass passes to the constructor.
 */
using System;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Directions
{
    public abstract class DirectionsPlace : WebMessage
    {
        #region Declares

        private EDirectionsPlaceType type;

        public EDirectionsPlaceType Type
        {
            get { return this.type; }
            // The setter is private, so the type cannot change after construction.
            private set { this.type = value; }
        }

        #endregion

        #region Constructors & Destructor

        protected DirectionsPlace(EDirectionsPlaceType type)
        {
            this.Type = type;
        }

        #endregion
    }
}
