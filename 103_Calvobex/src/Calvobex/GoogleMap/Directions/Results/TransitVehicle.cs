using System;

namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Transit vehicle </summary>
    public class TransitVehicle
    {
        /// <summary> Name </summary>
        public string Name { get; set; }

        /// <summary> Type </summary>
        public VehicleTypeOption? Type { get; set; }

        /// <summary> Icon </summary>
        public string Icon { get; set; }

        /// <summary> Local Icon </summary>
        public string LocalIcon { get; set; }
    }
}
