/*
 * Builds a query string from a path elevation request and hands it to the channel's
 * ExecuteStringAsync as its only argument, without reading any response.
 */
using Calvobex.GoogleMap.Elevation;

internal class ElevationInvoker
{
    internal ConnectivityMonitorBase Channel { get; private set; }

    internal ElevationInvoker(ConnectivityMonitorBase channel)
    {
        Channel = channel;
    }

    internal void SendPathRequest(PathElevationRequest request)
    {
        string query = PathElevationQueryBuilder.BuildQuery(0, request);

        Channel.ExecuteStringAsync("", new object[] { query });
    }
}
