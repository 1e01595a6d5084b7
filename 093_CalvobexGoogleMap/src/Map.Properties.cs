// The map's properties that Map.Setters.cs sets and reads (not in the repository; written from its calls): the values
// last sent to the page (PropMap), the sphere arc's radius and altitude, and its readiness checks.
using System;
using System.Windows.Controls;
using Calvobex.GoogleMap.Models.Wpf;

namespace Calvobex.GoogleMap
{
    /// <summary>The page's map types by their script names.</summary>
    public enum MapTypeId { roadmap, satellite, hybrid, terrain }

    public class MapLocationModel
    {
        public double Lat { get; set; }
        public double Lng { get; set; }
    }

    /// <summary>The values last sent to the page.</summary>
    public class MapProperties
    {
        public bool? Draggable { get; set; }
        public MapTypeId? MapTypeId { get; set; }
        public MapLocation Center { get; set; }
        public int? Zoom { get; set; }
    }

    public partial class Map : UserControl
    {
        public MapProperties PropMap { get; } = new MapProperties();

        public MapTypeId MapTypeId => PropMap.MapTypeId ?? MapTypeId.roadmap;

        /// <summary>Radius and altitude of the sphere arc (createSphericalArc).</summary>
        public double Radius { get; set; }
        public double Altitude { get; set; }

        private void EnsureInitialize() => CheckMapInitialized();

        private void ThrowWebView2SourceInitException() => throw new InvalidOperationException("The map's page is not loaded.");
    }
}

namespace Calvobex.GoogleMap.Models.Wpf
{
    public class MapLocation
    {
        public double Lat { get; set; }
        public double Lng { get; set; }
    }
}
