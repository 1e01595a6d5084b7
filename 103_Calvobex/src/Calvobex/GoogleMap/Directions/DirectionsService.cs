using Calvobex.GoogleMap.Directions.Request;
using Calvobex.GoogleMap.Directions.Results;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// A Directions service sends a directions request and returns an object containing a series of routes and steps
    /// by which to get from one location to another.
    /// </summary>
    public class DirectionsService
    {
        private bool _autoDisplayRouteEnable;
        private int _autodisplayedRoutesCount;
        private readonly DirectionsClient _directionsClient;

        internal DirectionsService(DirectionsClient a)
        {
            _directionsClient = a;
        }

        public event EventHandler<DirectionsServiceCompletedEventArgs> DirectionsServiceCompleted;

        internal void RaiseCompleted(int status, string result)
        {
            // The result is parsed only when a handler is subscribed; with no subscriber the
            // result string is never read.
            if (DirectionsServiceCompleted != null)
            {
                DirectionsResult directionsResult = DirectionsResultParser.ParseResult(0, result);

                // The integer status is cast to DirectionsStatusOption as received, without a
                // range check.
                DirectionsServiceCompleted(this, new DirectionsServiceCompletedEventArgs((DirectionsStatusOption)status, directionsResult));
            }
        }
        /// <summary>
        /// Gets the result whether the route information is automatically rendered or not after route search. If the result as true, the route is automatically rendered on the map.
        /// </summary>
        public async Task<bool> GetAutoDisplayRouteEnableAsync()
        {
            // While the channel is disconnected, the last value read is returned, which is false
            // before any successful query.
            if (_directionsClient.Channel.IsConnected)
            {
                _autoDisplayRouteEnable = await _directionsClient.QueryFlagAsync();
            }
            return _autoDisplayRouteEnable;
        }

        public void RemoveAllAutoDisplayedRoutes()
        {
            // The connection is ensured first so the clear signal is not sent over a closed
            // channel.
            _directionsClient.Channel.EnsureConnected();
            _directionsClient.SendSignal();
        }

        public async Task<int> GetAutoDisplayedRoutesCountAsync()
        {
            if (_directionsClient.Channel.IsConnected)
            {
                // While disconnected, the last count read is returned, which is 0 before any
                // successful query.
                _autodisplayedRoutesCount = await _directionsClient.QueryCountAsync();
            }
            return _autodisplayedRoutesCount;
        }

        public void BeginDirectionsService(DirectionsRequest directionsRequest)
        {
            // The connection is ensured before the request is sent; completion arrives later
            // through DirectionsServiceCompleted.
            _directionsClient.Channel.EnsureConnected();
            _directionsClient.SendRequest(directionsRequest);
        }
    }
}
