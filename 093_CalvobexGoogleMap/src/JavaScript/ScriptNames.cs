// The names the map's classes give the page-script runner (JavaScript.Map) and the delegates handed to them: one
// runner under each name (the page-script layer is not in the repository).
global using MapInstance = Calvobex.GoogleMap.JavaScript.Map;
global using ExecuteScriptHelper = Calvobex.GoogleMap.JavaScript.Map;
global using Requester = Calvobex.GoogleMap.JavaScript.Map;
global using MapJsAccess = Calvobex.GoogleMap.JavaScript.Map;
global using IMapScriptHandler = Calvobex.GoogleMap.JavaScript.Map;
global using Waiting = Calvobex.GoogleMap.JavaScript.Map;
global using Invoker = System.Action;
global using Executing = System.Action;

namespace Calvobex.GoogleMap.Directions.Factory
{
    internal class Javascript : JavaScript.Map
    {
        internal Javascript(Microsoft.Web.WebView2.Wpf.WebView2 webView) : base(webView) { }
    }
}
