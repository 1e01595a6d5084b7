using System;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Microsoft.CSharp.RuntimeBinder;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.GeoData.Extensions;

/// <summary>
/// Runs geometric calculations through the map's script bridge.
/// </summary>
internal class MapScriptClient
{
    /// <summary>
    /// The bridge that executes the map scripts.
    /// </summary>
    internal ConnectivityMonitorBase ActiveBridge { get; private set; }

    internal MapScriptClient(ConnectivityMonitorBase pBridge)
    {
        ActiveBridge = pBridge;
    }

    /// <summary>
    /// Measures the given path.
    /// </summary>
    internal async Task<double> MeasurePathAsync(Path pInput)
    {
        string p_Input = PathExtensions.EncodePath(pInput).Replace(StringLookup.Get("", 62422), StringLookup.Get("", 61788));

        return await ActiveBridge.ExecuteDoubleAsync(StringLookup.Get("", 59551), new object[] { p_Input });
    }

    /// <summary>
    /// Retrieves the duration of the given path.
    /// </summary>
    internal async Task<double> PathDurationAsync(Path pInput)
    {
        string p_Input = PathExtensions.EncodePath(pInput).Replace(StringLookup.Get("", 57928), StringLookup.Get("", 59281));

        return await ActiveBridge.ExecuteDoubleAsync(StringLookup.Get("", 63473), new object[] { p_Input });
    }

    /// <summary>
    /// Retrieves the coordinate reached from the input by the given distance and heading.
    /// </summary>
    internal async Task<LatLng> OffsetPointAsync(LatLng pInput, double pDistance, double pHeading)
    {
        object jResult = await ActiveBridge.ExecuteObjectAsync(StringLookup.Get("", 58550), new object[] { pInput.Lat, pInput.Lng, pDistance, pHeading });
        if ((dynamic)jResult == null)
        {
            return null;
        }
        return new LatLng(ReadNumber(jResult, StringLookup.Get("", 57471)), ReadNumber(jResult, StringLookup.Get("", 63414)));
    }

    /// <summary>
    /// Retrieves the cost of the given path.
    /// </summary>
    internal async Task<double> PathCostAsync(Path pInput)
    {
        string p_Input = PathExtensions.EncodePath(pInput).Replace(StringLookup.Get("", 62744), StringLookup.Get("", 57442));

        return await ActiveBridge.ExecuteDoubleAsync(StringLookup.Get("", 61899), new object[] { p_Input });
    }

    /// <summary>
    /// Checks whether the point lies on the polyline within the given tolerance.
    /// </summary>
    internal async Task<bool> IsNearPolylineAsync(LatLng pInput, Polyline pLine, double pTolerance)
    {
        string p_Input = PathExtensions.EncodePath(pLine.Path).Replace(StringLookup.Get("", 58176), StringLookup.Get("", 61748));

        return await ActiveBridge.ExecuteBoolAsync(StringLookup.Get("", 62749), new object[] { pInput.Lat, pInput.Lng, p_Input, pTolerance });
    }

    /// <summary>
    /// Checks whether the point lies in the polygon within the given tolerance.
    /// </summary>
    internal async Task<bool> IsInPolygonAsync(LatLng pInput, Polygon pShape, double pTolerance)
    {
        string p_Input = PathExtensions.EncodePaths(pShape.Paths).Replace(StringLookup.Get("", 59895), StringLookup.Get("", 57659));

        return await ActiveBridge.ExecuteBoolAsync(StringLookup.Get("", 59570), new object[] { pInput.Lat, pInput.Lng, p_Input, pTolerance });
    }

    private static double ReadNumber(object pSource, string pMemberName)
    {
        CallSite<Func<CallSite, object, object>> site = CallSite<Func<CallSite, object, object>>.Create(
            Binder.GetMember(CSharpBinderFlags.None, pMemberName, typeof(MapScriptClient),
                new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }));
        return (double)(dynamic)site.Target(site, pSource);
    }
}
