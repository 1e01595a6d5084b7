/// <summary>
/// Reports true for the Bus and Subway status codes only.
/// </summary>
internal static class StateExtensions {
    internal static bool IsSpecificState(this StatusCode d) {
        return (d == StatusCode.Bus || d == StatusCode.Subway) ? true : false;
    }
}
