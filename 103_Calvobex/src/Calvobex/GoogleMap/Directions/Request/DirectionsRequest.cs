/*
 * Holds the inputs for a directions query and checks them in Validate: origin, destination, travel
 * mode, optional transit or driving settings, waypoints, route flags and region. Each property is
 * a plain get/set over a private field with no checks of its own, so bad values are caught only
 * when Validate runs. The constructor sets TravelMode to Driving and leaves everything else null.
 * Origin and Destination must therefore be set before Validate is called, or it throws. Validate
 * checks the types of the locations and waypoints first. Only when a DrivingChoice is present does
 * it then check that the departure time is not in the past.
 */
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Directions.Request
{
    /// <summary>
    /// The object is mutable and reached only through its properties. The DebuggerBrowsable Never
    /// attributes hide the raw fields from the debugger's variable views, so only the properties
    /// show.
    /// </summary>
    public class DirectionsRequest
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ILocation gpm;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ILocation gpn;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TravelModeOption gpo;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TransitType gpp;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DrivingChoice gpq;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private UnitSystemOption? gpr;

        /// <summary>
        /// The setter stores the caller's list reference, so later changes to that list are seen by
        /// Validate. Null means no waypoints and skips the waypoint check.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<IWayPoint> gps;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? gpt;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? gpu;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? gpv;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? gpw;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool? gpx;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string gpy;

        public ILocation Origin
        {
            get
            {
                return gpm;
            }
            set
            {
                gpm = value;
            }
        }

        public ILocation Destination
        {
            get
            {
                return gpn;
            }
            set
            {
                gpn = value;
            }
        }

        public TravelModeOption TravelMode
        {
            get
            {
                return gpo;
            }
            set
            {
                gpo = value;
            }
        }

        public TransitType TransitType
        {
            get
            {
                return gpp;
            }
            set
            {
                gpp = value;
            }
        }

        public DrivingChoice DrivingChoice
        {
            get
            {
                return gpq;
            }
            set
            {
                gpq = value;
            }
        }

        public UnitSystemOption? UnitSystem
        {
            get
            {
                return gpr;
            }
            set
            {
                gpr = value;
            }
        }

        public List<IWayPoint> WayPointCollection
        {
            get
            {
                return gps;
            }
            set
            {
                gps = value;
            }
        }

        public bool? OptimizeWaypoints
        {
            get
            {
                return gpt;
            }
            set
            {
                gpt = value;
            }
        }

        public bool? ProvideRouteAlternatives
        {
            get
            {
                return gpu;
            }
            set
            {
                gpu = value;
            }
        }

        public bool? AvoidHighways
        {
            get
            {
                return gpv;
            }
            set
            {
                gpv = value;
            }
        }

        public bool? AvoidTolls
        {
            get
            {
                return gpw;
            }
            set
            {
                gpw = value;
            }
        }

        public bool? AvoidFerries
        {
            get
            {
                return gpx;
            }
            set
            {
                gpx = value;
            }
        }

        public string Region
        {
            get
            {
                return gpy;
            }
            set
            {
                gpy = value;
            }
        }

        /// <summary>
        /// Every property is set through its setter, and Driving is the only non-null value set
        /// here.
        /// </summary>
        public DirectionsRequest()
        {
            Origin = null;
            Destination = null;
            TravelMode = TravelModeOption.Driving;
            TransitType = null;
            DrivingChoice = null;
            UnitSystem = null;
            WayPointCollection = null;
            OptimizeWaypoints = null;
            ProvideRouteAlternatives = null;
            AvoidHighways = null;
            AvoidTolls = null;
            AvoidFerries = null;
            Region = null;
        }

        public void Validate()
        {
            // The as casts make a null Origin and an ILocation of any other type fail alike,
            // because both casts yield null and the call throws. For example, Origin = new
            // LatLngLocation(1, 2) passes this check.
            LatLngLocation latLngLocation = Origin as LatLngLocation;
            AddressLocation addressLocation = Origin as AddressLocation;
            if (latLngLocation == null && addressLocation == null)
            {
                throw new System.ArgumentException("No origin specified or specified origin is not of a correct type.");
            }
            // Destination is checked only after Origin passes, so when both are wrong the origin
            // message is the one thrown.
            LatLngLocation latLngLocation2 = Destination as LatLngLocation;
            AddressLocation addressLocation2 = Destination as AddressLocation;
            if (latLngLocation2 == null && addressLocation2 == null)
            {
                throw new System.ArgumentException("No destination specified or specified destination is not of a correct type.");
            }
            // A null list skips this loop and an empty list passes, but a null entry in the list
            // fails both casts and throws.
            if (WayPointCollection != null)
            {
                foreach (IWayPoint item in WayPointCollection)
                {
                    LatLngWayPoint latLngWayPoint = item as LatLngWayPoint;
                    AddressWayPoint addressWayPoint = item as AddressWayPoint;
                    if (latLngWayPoint == null && addressWayPoint == null)
                    {
                        throw new System.ArgumentException("One or more of the way point locations are not of a correct type.");
                    }
                }
            }
            // With no DrivingChoice the time check is skipped, and TransitType is never checked
            // because Validate does not read it.
            if (DrivingChoice == null)
            {
                return;
            }
            // A departure up to one minute in the past is allowed, measured in local time. If
            // DepartureTime was set 30 seconds ago, TotalMinutes is -0.5 and the method returns;
            // 90 seconds ago gives -1.5 and throws. A default DrivingChoice stamped with
            // DateTime.Now therefore passes if validated within a minute.
            System.TimeSpan timeSpan = DrivingChoice.DepartureTime - System.DateTime.Now;
            bool num = timeSpan.TotalMinutes < -1.0;
            if (!num)
            {
                return;
            }
            throw new System.ArgumentException("DepartureTime must not be earlier than the point in time that the request is made.");
        }
    }
}
