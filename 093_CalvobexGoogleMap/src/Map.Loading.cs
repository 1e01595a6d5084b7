/*
 * Prepares the map's WebView2 control when it loads and sends requests to the page. OnMapLoaded
 * first runs clofz.clpna if clpnj is false, builds environment options with a language and an
 * optional proxy argument, creates the environment, then attaches a basic-authentication handler.
 * The request methods each call clogw first, then pass a call string and its arguments to clogg.
 */
using System.Collections.Generic;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using Microsoft.Web.WebView2.Core;

namespace Calvobex.GoogleMap
{
    public partial class Map
    {
        private async Task<bool> RunInitialScript()
        {
            clogw();
            return await clogg.closa(ojgsr.clpts(26877), new object[] { });
        }

        private async void OnMapLoaded(object sender, RoutedEventArgs e)
        {
            if (!clofz.clpnj)
            {
                await clofz.clpna();
            }

            var webView2EnvironmentOptions = new CoreWebView2EnvironmentOptions(null, null, null, false, (List<CoreWebView2CustomSchemeRegistration>)null)
            {
                Language = ojgpj.clpjp(clofw.clpkn),
            };
            // The proxy argument is added only when clogd exists and clpld returns false; for
            // example, clplf "h" and clplg 8080 give --proxy-server="h:8080".
            if (!(clogd is null) && !clogd.clpld())
            {
                var additionalArguments = new StringBuilder();

                additionalArguments.Append("--proxy-server=\"");
                additionalArguments.Append(clogd.clplf);
                additionalArguments.Append(":");
                additionalArguments.Append(clogd.clplg.ToString());
                additionalArguments.Append("\"");
                webView2EnvironmentOptions.AdditionalBrowserArguments = additionalArguments.ToString();
            }

            var webView2Environment = await CoreWebView2Environment.CreateAsync(null, ojgoh.cloez, webView2EnvironmentOptions);
            // The environment is created first so that its options, including the language and
            // proxy, apply when this control initializes.
            await _webView2.EnsureCoreWebView2Async(webView2Environment);

            // The basic-authentication handler can only be attached once initialization has
            // produced CoreWebView2.
            if (!(_webView2.CoreWebView2 is null))
            {
                _webView2.CoreWebView2.BasicAuthenticationRequested += clolp;
            }
        }

        private static async void ApplySettings(ojgqj settings)
        {
            clofz.clpnk = settings.clpnk;
            clofz.clpnl = settings.clpnl;
            clofz.clpnm = settings.clpnm;
            // A null clpnc keeps the current value, while the other three fields are always
            // overwritten.
            if (settings.clpnc != null)
            {
                clofz.clpnc = settings.clpnc;
            }

            // This uses the same guard as OnMapLoaded, so clpna runs only while clpnj is false.
            if (!clofz.clpnj)
            {
                await clofz.clpna();
            }
        }

        private async Task RequestAddress(GeoData.LatLng latLng)
        {
            clogw();
            await clogg.clort("objMap.getAddress({0}, {1})", new object[] { latLng.Lat, latLng.Lng });
        }

        private async Task RequestAddressRange(GeoData.LatLngBounds latLngBounds)
        {
            clogw();
            // The bounds fill placeholders {0} to {3} in south, west, north, east order.
            await clogg.clort("objMap.getAddressRange({0}, {1}, {2}, {3})", new object[] { latLngBounds.South, latLngBounds.West, latLngBounds.North, latLngBounds.East });
        }

        private async Task ExecuteWithFlag(bool enabled)
        {
            clogw();
            await clogg.clort(ojgsr.clpts(25877), new object[] { enabled });
        }
    }
}
