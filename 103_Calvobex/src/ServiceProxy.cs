/// <summary>
/// Wraps a ConnectivityMonitorBase channel given at construction and sends it named commands. One
/// query is awaited for a bool; the other four calls go through ExecuteStringAsync without
/// awaiting, so those methods return before the channel finishes. SendRequest runs
/// request.Validate() first, then sends the query built by RequestQueryBuilder.
/// </summary>
internal class ServiceProxy {
  internal ServiceProxy(ConnectivityMonitorBase conn) {
    this.Channel = conn;
  }
  internal ConnectivityMonitorBase Channel { get; private set; }
  internal async System.Threading.Tasks.Task<bool> QueryFlagAsync() {
    return await this.Channel.ExecuteBoolAsync("UNREADABLE_FLAG_QUERY", null);
  }
  internal void SendFlag(bool value) {
    this.Channel.ExecuteStringAsync("Google_v3_UsingClientLocation", value);
  }
  internal void SendSignal() {
    this.Channel.ExecuteStringAsync("Google_v3_RemoveEvents", null);
  }
  internal void SendCount(int limit) {
    this.Channel.ExecuteStringAsync("Google_v3_SetActionHistoryLimit", limit);
  }
  internal void SendRequest(Calvobex.GoogleMap.Directions.Request.DirectionsRequest request) {
    request.Validate();
    this.Channel.ExecuteStringAsync("Google_v3_DrawDirection", RequestQueryBuilder.BuildRequestQuery(1, request));
  }
}
