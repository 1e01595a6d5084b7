/*
 * A composite geometry that holds child geometries and serializes them as a dictionary with the
 * type name and a geometries array made of each child's own dictionary.
 */
using System.Collections.Generic;
using System.Linq;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
    public class GeometryCollection : Geometry
    {
        private const string GeometriesKey = "geometries";

        public List<Geometry> Geometries { get; private set; }

        public GeometryCollection(List<Geometry> geometries) : base(GeometryTypeOption.GeometryCollection)
        {
            var geometriesList = geometries;

            // A null argument becomes an empty list, so Geometries is never null after
            // construction; a non-null list is stored by reference, not copied.
            if (geometries == null)
                geometriesList = new List<Geometry>();

            this.Geometries = geometriesList;
        }

        public override void Clear()
        {
            // Clears each child before emptying this list, so nested collections are cleared
            // recursively.
            foreach (var geometry in this.Geometries)
                geometry.Clear();

            this.Geometries.Clear();
        }

        internal override object ToDictionary()
        {
            var result = new Dictionary<string, object> 
            { 
                { TypeKey, this.Type.ToString() }
            };

            // Keeps the children's order; with two children, the array holds their two
            // dictionaries at indexes 0 and 1.
            var list = new object[this.Geometries.Count];

            for (int index = 0; index < this.Geometries.Count; index++)
                list[index] = this.Geometries[index].ToDictionary();

            result.Add(GeometriesKey, list);

            return result;
        }
    }
}
