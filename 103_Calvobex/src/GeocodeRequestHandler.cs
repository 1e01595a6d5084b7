/*
 * Turns geocoding requests into calls on a connectivity channel. The constructor sets the channel
 * once. Each Send method validates its request, formats it and passes the resulting string as the
 * only argument to ExecuteStringAsync under a fixed operation name.
 */
using Calvobex.GoogleMap.Geocoding.Requests;

internal class GeocodeRequestHandler
{
    private ConnectivityMonitorBase requestChannel;

    internal ConnectivityMonitorBase RequestChannel
    {
        get { return requestChannel; }
        private set { requestChannel = value; }
    }

    internal GeocodeRequestHandler(ConnectivityMonitorBase requestChannel)
    {
        RequestChannel = requestChannel;
    }

    internal void SendAddressRequest(GeocoderAddressRequest geocoderAddressRequest)
    {
        // Validate runs before formatting, so any exception it throws stops the request before it
        // reaches the channel.
        geocoderAddressRequest.Validate();
        // The value that ExecuteStringAsync returns is not kept, and this method does not wait for
        // the call to complete.
        RequestChannel.ExecuteStringAsync("geocodeAddress", new object[] { AddressRequestFormatter.FormatAddressRequest(0, geocoderAddressRequest) });
    }

    internal void SendLocationRequest(GeocoderLocationRequest geocoderLocationRequest)
    {
        geocoderLocationRequest.Validate();
        RequestChannel.ExecuteStringAsync("geocodeLocation", new object[] { LocationRequestFormatter.FormatLocationRequest(0, geocoderLocationRequest) });
    }
}
