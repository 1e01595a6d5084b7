/*
 * Reads the map's current view state for callers. Each query method calls CheckInitialized first,
 * then awaits _jsInvokeHelper with a JavaScript function name and returns the typed value it gives
 * back. GetSnapshot instead captures the WebView2 control's rendered page as a PNG and turns it
 * into a frozen BitmapImage, returning null if any step throws.
 */
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Places;
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Microsoft.Web.WebView2.Core;

namespace Calvobex.GoogleMap
{
    public partial class Map : UserControl
    {
        /// <summary>
        /// 获取当前页面的渲染状态
        /// </summary>
        public async Task<bool> GetReady()
        {
            CheckInitialized();
            // The result comes straight from the JavaScript function named here, with no further
            // conversion or check on the C# side.
            var isReady = await _jsInvokeHelper.InvokeBool("google.maps.hasPanoFinished");
            return isReady;
        }

        /// <summary>
        /// Determines whether the user can freely tilt the map fixing the zoom and center.
        /// </summary>
        /// <returns>False if the tilt gesture is disabled.</returns>
        public async Task<bool> GetTilt()
        {
            CheckInitialized();
            var time = await _jsInvokeHelper.InvokeBool("google.maps.getTilt");
            return time;
        }

        /// <summary>
        /// Returns the latitude/longitude bounds of the current map view.
        /// </summary>
        /// <returns>The bounding box of the visible viewport.</returns>
        public async Task<LatLngBounds> GetBounds()
        {
            CheckInitialized();
            var latLngBounds = await _jsInvokeHelper.InvokeLatLngBounds("google.maps.getBounds");
            return latLngBounds;
        }

        /// <summary>
        /// 当前地图视图（屏幕上的地理区域）中心的纬度/经度
        /// </summary>
        /// <returns>当前地图视图的经度/纬度</returns>
        public async Task<LatLng> GetCenter()
        {
            CheckInitialized();
            var latLng = await _jsInvokeHelper.InvokeLatLng("google.maps.getCenter");
            return latLng;
        }

        /// <summary>
        /// 当前对象的高度
        /// </summary>
        public async Task<double?> GetHeight()
        {
            CheckInitialized();
            var height = await _jsInvokeHelper.InvokeNullableDouble("google.maps.getHeight");
            return height;
        }

        /// <summary>
        /// 截取当前地图视图的图像
        /// </summary>
        /// <returns>截取的图像，截取失败时为 null</returns>
        public async Task<BitmapImage> GetSnapshot()
        {
            CheckInitialized();
            BitmapImage image = null;
            try
            {
                using (var stream = new MemoryStream())
                {
                    await _webView2.CoreWebView2.CapturePreviewAsync(CoreWebView2CapturePreviewImageFormat.Png, stream);
                    // CapturePreviewAsync leaves the stream positioned at its end, so it is
                    // rewound to 0 to let the decoder read the PNG from its first byte.
                    stream.Position = 0;
                    image = new BitmapImage();
                    image.BeginInit();
                    // OnLoad makes EndInit decode every byte at once, so the image stays usable
                    // after the using block disposes the stream.
                    image.CacheOption = BitmapCacheOption.OnLoad;
                    image.StreamSource = stream;
                    image.EndInit();
                    // Freezing makes the bitmap read-only, which lets WPF use it from threads
                    // other than the one that created it.
                    image.Freeze();
                }
            }
            catch
            {
                // An exception from either the capture or the decoding is swallowed here, so
                // callers get null rather than a partly built image.
                image = null;
            }
            return image;
        }
    }
}
