/*
 * Forwards map reads and writes to named JsApi script functions through the
 * ConnectivityMonitorBase host held in ScriptHost, which is set only by the constructor. Getters
 * await an integer or dynamic object from the script and convert it into MapTypeIdOption, int,
 * LatLngBounds or Point values. Setters pack their arguments into an object array, do not await
 * the call and read no result.
 */
#region

using System.Drawing;
using System.Threading.Tasks;
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.GeoData;

#endregion

internal class MapScriptBridge
{
    internal ConnectivityMonitorBase ScriptHost { get; private set; }

    internal MapScriptBridge(ConnectivityMonitorBase host)
    {
        this.ScriptHost = host;
    }

    #region map options
    internal async Task<MapTypeIdOption> GetMapTypeIdAsync()
    {
        // The script's integer is cast straight to MapTypeIdOption, so the script's numbering must
        // match the enum values; SetMapTypeId sends the same integer form back.
        var r = await ScriptHost.ExecuteIntAsync("JsApi.getMapTypeId", null);
        return (MapTypeIdOption)r;
    }

    internal void SetMapTypeId(MapTypeIdOption arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setMapTypeId", new object[] { (int)arg });
    }

    internal async Task<int> GetIntValueAsync()
    {
        // Reads the map zoom level; SetNumber writes it through setMapZoom.
        var r = await ScriptHost.ExecuteIntAsync("JsApi.getMapZoom", null);
        return r;
    }

    internal void SetNumber(int arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setMapZoom", new object[] { arg });
    }

    internal void SetLatLng(LatLng arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setMapCenter", new object[] { arg.Lat, arg.Lng });
    }

    internal async Task<int> GetIndexAsync()
    {
        // Reads the map tilt; SetIndex writes it through setMapTilt.
        var r = await ScriptHost.ExecuteIntAsync("JsApi.getMapTilt", null);
        return r;
    }

    internal void SetIndex(int arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setMapTilt", new object[] { arg });
    }

    internal async Task<LatLngBounds> GetBoundsAsync()
    {
        // Members are bound by name at runtime, so a result lacking swX, swY, neX or neY throws
        // when read; the four values go to LatLngBounds in the same southwest-then-northeast order
        // that SetBounds sends.
        dynamic r = await ScriptHost.ExecuteObjectAsync("JsApi.getMapBounds", null);
        double swX = (double)r.swX;
        double swY = (double)r.swY;
        double neX = (double)r.neX;
        double neY = (double)r.neY;
        return new LatLngBounds(swX, swY, neX, neY);
    }

    internal void SetBounds(LatLngBounds arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setMapBounds", new object[] { arg.SwLatLng.Lat, arg.SwLatLng.Lng, arg.NeLatLng.Lat, arg.NeLatLng.Lng });
    }

    internal void SetViewBounds(LatLngBounds arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setViewBounds", new object[] { arg.SwLatLng.Lat, arg.SwLatLng.Lng, arg.NeLatLng.Lat, arg.NeLatLng.Lng });
    }
    #endregion

    /// <summary>
    /// 指定した緯度経度情報（LatLng）に対応した画面上の位置を取得します。
    /// </summary>
    internal async Task<Point> LatLngToPointAsync(double lat, double lng)
    {
        dynamic r = await ScriptHost.ExecuteObjectAsync("JsApi.fromLatLngToPoint", new object[] { lat, lng });
        // If the script returns fractional pixel values, the int casts truncate them, so 12.7
        // becomes 12.
        var p = new Point((int)r.x, (int)r.y);
        return p;
    }

    internal async Task<int> GetCountAsync()
    {
        // Returns whatever integer the script's connectNetwork function yields.
        var r = await ScriptHost.ExecuteIntAsync("JsApi.connectNetwork", null);
        return r;
    }

    internal void RefreshView()
    {
        // Removes every map event handler in the script rather than redrawing the map.
        ScriptHost.ExecuteStringAsync("JsApi.clearAllMapEventHandlers", null);
    }

    internal void SetFlag(int arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setErrorScreenFlag", new object[] { arg });
    }

    internal void ClearView()
    {
        // Removes the drawn map route.
        ScriptHost.ExecuteStringAsync("JsApi.clearMapRoute", null);
    }

    internal void SetOption(int arg)
    {
        ScriptHost.ExecuteStringAsync("JsApi.setMapSwitchingStyledMapLineColor", new object[] { arg });
    }
}
