/*
 * Joins a list of waypoints into one query fragment. Each waypoint is formatted by the
 * single-waypoint overload at the next query-set position, and the segment separator for the
 * current position is placed between them.
 */
using System.Text;
using System.Collections.Generic;

using Calvobex.GoogleMap.Directions.Request;

internal partial class WayPointListFormatter
{
    internal static string FormatWayPoints( int querySetPosition, List<IWayPoint> waipoints )
    {
        string curentQuery = string.Empty;

        #region Check

        // A null or empty list yields an empty string.
        if( waipoints == null || waipoints.Count <= 0 )
        {
            return curentQuery;
        }

        #endregion

        #region Write

        StringBuilder sb = new StringBuilder(); 

        for( int i = 0; i < waipoints.Count; i++ )
        {
            // The separator goes only between items: waypoints A, B, C give A, sep, B, sep, C,
            // with nothing after C.
            bool hasMorePoints = i < waipoints.Count - 1;

            sb.Append( FormatWayPoints( querySetPosition + 1, waipoints[i] ) );

            if( hasMorePoints ) 
            {
                sb.Append( SegmentHelper.GetSegment( querySetPosition ) );
            }
        }

        curentQuery = sb.ToString();
        
        #endregion

        return curentQuery;
    }
}
