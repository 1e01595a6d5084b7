/*
 * Abstract base for data-layer geometries. Each geometry keeps the GeometryTypeOption fixed at
 * construction and turns itself into a dictionary through ToDictionary, using the shared type and
 * coordinates keys.
 */
using System;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
    public abstract class Geometry
    {
        internal const string TypeKey = "type";
        internal const string CoordinatesKey = "coordinates";

        public GeometryTypeOption Type { get; private set; }

        public abstract void Clear();

        protected Geometry(GeometryTypeOption type)
        {
            this.Type = type;
        }

        internal abstract object ToDictionary();

        /// <summary>
        /// Returns false for null or any object that is not a Geometry. Otherwise only Type is
        /// compared, so two geometries of the same type with different contents count as equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            var item = obj as Geometry;
            bool isItemNull = item == null;

            if (isItemNull)
                return false;

            return this.Type == item.Type;
        }
    }
}
