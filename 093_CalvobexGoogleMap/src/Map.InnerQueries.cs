/*
 * Reads the hosted map script's current state: the zoom, the map type as a name or a number,
 * marker-relock results and two boolean state flags. Each method first calls
 * InnerCheckMapAvailable, then evaluates one fixed "api." expression through _webService and
 * returns its typed result. No state is kept here, and the methods do not depend on each other's
 * call order.
 */
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Wpf;
using System;
using System.Threading.Tasks;
using System.Windows.Controls;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl
    {
        private async Task<double?> InnerGetMapZoomAsync()
        {
            InnerCheckMapAvailable();
            // The return type is nullable, so callers must handle a null zoom.
            return await _webService.ExecuteScriptForDoubleAsync("api.getZoom()");
        }

        private async Task<Boolean> InnerGetFirstScriptStateAsync()
        {
            InnerCheckMapAvailable();
            return await _webService.ExecuteScriptForBooleanAsync("api.firstStatePlaceholder()");
        }

        private async Task<EMapTypeId> InnerGetMapTypeIdAsync()
        {
            InnerCheckMapAvailable();
            // Double quotes are stripped before parsing, so a quoted result such as "\"roadmap\""
            // reaches InnerMapTypeIdFromString as roadmap.
            return GoogleMapHelper.InnerMapTypeIdFromString((await _webService.ExecuteScriptForStringAsync("api.getMapTypeId()")).Replace("\"", string.Empty));
        }

        private async Task<int> InnerGetMapTypeIdToNumberAsync()
        {
            InnerCheckMapAvailable();
            return await _webService.ExecuteScriptForInt32Async("api.getMapTypeIdToNumber()");
        }

        private async Task<Boolean> InnerRelockMarkersAsync()
        {
            InnerCheckMapAvailable();
            return await _webService.ExecuteScriptForBooleanAsync("api.relockMarkers()");
        }

        private async Task<Boolean> InnerRelockFromMapClickAsync()
        {
            InnerCheckMapAvailable();
            return await _webService.ExecuteScriptForBooleanAsync("api.isRelockFromMapClick()");
        }

        private async Task<Boolean> InnerGetSecondScriptStateAsync()
        {
            InnerCheckMapAvailable();
            return await _webService.ExecuteScriptForBooleanAsync("api.secondStatePlaceholder()");
        }
    }
}
