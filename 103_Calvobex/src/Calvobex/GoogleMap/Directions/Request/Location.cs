/*
 * Holds a directions request location or waypoint given as an address string; the waypoint also
 * carries a stopover flag, and both values are set through the constructor.
 */
using System.Diagnostics;

namespace Calvobex.GoogleMap.Directions.Request
{
    public class AddressLocation : ILocation
    {
        /// <summary>
        /// Hidden from the debugger so the variable view shows the Address property without also
        /// showing this backing field.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string address;

        public string Address
        {
            get => address;
            set => address = value;
        }

        public AddressLocation(string address) => Address = address;
    }

    public class AddressWayPoint : IWayPoint
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string address;

        /// <summary>
        /// Hidden like the address field, so only Stopover appears in the debugger.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool stopover;

        public string Address
        {
            get => address;
            set => address = value;
        }

        public bool Stopover
        {
            get => stopover;
            set => stopover = value;
        }

        public AddressWayPoint(string address, bool stopover)
        {
            Address = address;
            Stopover = stopover;
        }
    }
}
