// The map's WebView2 host (the page-script layer is not in the repository; written from its callers): runs the
// scripts that the map's values and services build in the page that Map loads.
using System.Threading.Tasks;
using System.Windows.Controls;
using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl
    {
        /// <summary>The map whose page runs the scripts of values not bound to a map.</summary>
        internal static Map Current { get; private set; }

        internal static async Task<bool> EvaluateJavaScriptAsync(string script)
        {
            var map = Current;
            if (map?._webView2.CoreWebView2 == null) return false;
            await map._webView2.ExecuteScriptAsync(script);
            return true;
        }
    }
}
