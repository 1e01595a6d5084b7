using Calvobex.GoogleMap.Places;
using Calvobex.GoogleMap.Places.Search.NearbySearch;
using Calvobex.GoogleMap.Places.Search.PhoneNumberSearch;
using Calvobex.GoogleMap.Places.Search.QuerySearch;
using Calvobex.GoogleMap.Places.Search.RadarSearch;
using Calvobex.GoogleMap.Places.Search.TextSearch;

internal class PlacesSearchDispatcher
{
    /// <summary>
    /// An object that contains all required logic for interacting with the embedded browser object.
    /// </summary>
    internal ConnectivityMonitorBase Transport { get; private set; }

    /// <summary>
    /// Instantiates a new instance of <see cref="PlacesSearchDispatcher"/>. Calling the methods of this type allows 
    /// you to execute JavaScripts inside the embedded browser control.
    /// </summary>
    /// <param name="transport">An object that contains all required logic for interacting with the 
    /// embedded browser object.</param>
    internal PlacesSearchDispatcher(ConnectivityMonitorBase transport)
    {
        Transport = transport;
    }

    /// <summary>
    /// Runs a Places API Query Search Request.
    /// </summary>
    /// <param name="request">A <see cref="QuerySearchRequest"/>.</param>
    internal void SendQuerySearch(QuerySearchRequest request)
    {
        request.Validate();
        LocationBias bias = request.LocationBias;

        if (bias != null && bias.Point != null)
        {
            Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[]
            {
                request.Query,
                bias.Point.Lat,
                bias.Point.Lng
            });
            return;
        }

        if (bias != null && bias.Bounds != null)
        {
            Calvobex.GoogleMap.GeoData.LatLngBounds bounds = bias.Bounds;
            Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[]
            {
                request.Query,
                bounds.SwLatLng.Lat,
                bounds.SwLatLng.Lng,
                bounds.NeLatLng.Lat,
                bounds.NeLatLng.Lng
            });
            return;
        }

        if (bias != null && bias.Center != null)
        {
            Calvobex.GoogleMap.GeoData.LatLng center = bias.Center;
            Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[]
            {
                request.Query,
                center.Lat,
                center.Lng,
                bias.Radius
            });
            return;
        }

        Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[] { request.Query });
    }

    /// <summary>
    /// Runs a Places API Phone Number Search Request.
    /// </summary>
    /// <param name="request">A <see cref="PhoneNumberSearchRequest"/>.</param>
    internal void SendPhoneNumberSearch(PhoneNumberSearchRequest request)
    {
        request.Validate();
        LocationBias bias = request.LocationBias;

        if (bias != null && bias.Point != null)
        {
            Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[]
            {
                request.PhoneNumber,
                bias.Point.Lat,
                bias.Point.Lng
            });
            return;
        }

        if (bias != null && bias.Bounds != null)
        {
            Calvobex.GoogleMap.GeoData.LatLngBounds bounds = bias.Bounds;
            Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[]
            {
                request.PhoneNumber,
                bounds.SwLatLng.Lat,
                bounds.SwLatLng.Lng,
                bounds.NeLatLng.Lat,
                bounds.NeLatLng.Lng
            });
            return;
        }

        if (bias != null && bias.Center != null)
        {
            Calvobex.GoogleMap.GeoData.LatLng center = bias.Center;
            Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[]
            {
                request.PhoneNumber,
                center.Lat,
                center.Lng,
                bias.Radius
            });
            return;
        }

        Transport.ExecuteStringAsync("place/queryautocomplete/json", new object[] { request.PhoneNumber });
    }

    /// <summary>
    /// Runs a Places API Nearby Search Request (With Bounds).
    /// </summary>
    /// <param name="request">A <see cref="NearbySearchBoundsRequest"/>.</param>
    internal void SendNearbySearchBounds(NearbySearchBoundsRequest request)
    {
        request.Validate();
        Transport.ExecuteStringAsync("place/nearbysearch/json", new object[]
        {
            NearbyBoundsEncoder.BuildBoundsParameters(0, request),
            0
        });
    }

    /// <summary>
    /// Runs a Places API Text Search Request (With Bounds).
    /// </summary>
    /// <param name="request">A <see cref="TextSearchBoundsRequest"/>.</param>
    internal void SendTextSearchBounds(TextSearchBoundsRequest request)
    {
        request.Validate();
        Transport.ExecuteStringAsync("place/textsearch/json", new object[]
        {
            TextSearchBoundsRequestFormatter.FormatBoundsRequest(0, request),
            2
        });
    }

    /// <summary>
    /// Runs a Places API Text Search with Location and Radius.
    /// </summary>
    /// <param name="request">A <see cref="TextSearchLocationRadiusRequest"/>.</param>
    internal void SendTextSearchLocationRadius(TextSearchLocationRadiusRequest request)
    {
        request.Validate();
        Transport.ExecuteStringAsync("", new object[]
        {
            TextSearchLocationRadiusRequestFormatter.FormatLocationRadiusRequest(0, request),
            3
        });
    }

    /// <summary>
    /// Runs a Places API Radar Search Request (With Bounds).
    /// </summary>
    /// <param name="request">A <see cref="RadarSearchBoundsRequest"/>.</param>
    internal void SendRadarSearchBounds(RadarSearchBoundsRequest request)
    {
        request.Validate();
        Transport.ExecuteStringAsync("", new object[]
        {
            BoundsRequestBuilder.FormatBounds(0, request),
            4
        });
    }

    /// <summary>
    /// Runs a Places API Place Details Request.
    /// </summary>
    /// <param name="request">A <see cref="Calvobex.GoogleMap.Places.Search.PlaceDetailsRequest"/>.</param>
    internal void SendPlaceDetails(Calvobex.GoogleMap.Places.Search.PlaceDetailsRequest request)
    {
        request.Validate();
        Transport.ExecuteStringAsync("", new object[] { request.PlaceId });
    }
}
