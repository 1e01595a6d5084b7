/*
 * Runs script calls in a WebView2-hosted map and converts their results. ExecuteStringAsync builds
 * a call script from a method name and arguments and returns the raw result text. The bool,
 * double, int and object variants each await it and parse that text. CapturePreviewImageAsync
 * returns a PNG snapshot of the view as an Image. All of this work goes through the ibw member of
 * the map passed to the constructor.
 */
using System;
using System.IO;
using System.Drawing;
using System.Globalization;
using System.Threading.Tasks;
using Microsoft.Web.WebView2.Core;
using Calvobex.GoogleMap;

internal partial class WebViewBridge : ConnectivityMonitorBase
{
    private readonly Map map;

    internal WebViewBridge(Map map, SerializableRecord watchOnly) => this.map = map;

    internal override async Task<object> CapturePreviewImageAsync()
    {
        MemoryStream ms = new MemoryStream();
        // The memory stream receives the PNG bytes, which Image.FromStream then decodes.
        await this.map.ibw.CoreWebView2.CapturePreviewAsync(CoreWebView2CapturePreviewImageFormat.Png, ms);

        Image image = Image.FromStream(ms);
        ms.Dispose();

        return image;
    }

    internal override async Task<bool> ExecuteBoolAsync(string methodName, object[] args = null)
    {
        string scriptResult = await this.ExecuteStringAsync(methodName, args);

        bool result = bool.Parse(scriptResult);
        return result;
    }

    internal override async Task<double> ExecuteDoubleAsync(string methodName, object[] args = null)
    {
        string scriptResult = await this.ExecuteStringAsync(methodName, args);

        // Invariant culture makes a result such as "1.5" parse as 1.5 whatever the current culture
        // is.
        double result = double.Parse(scriptResult, CultureInfo.InvariantCulture);
        return result;
    }

    internal override async Task<object> ExecuteObjectAsync(string methodName, object[] args = null)
    {
        string scriptResult = await this.ExecuteStringAsync(methodName, args);

        object result = JsonHelper.DeserializeJson(scriptResult);
        return result;
    }

    internal override async Task<int> ExecuteIntAsync(string methodName, object[] args = null)
    {
        string scriptResult = await this.ExecuteStringAsync(methodName, args);

        int result = int.Parse(scriptResult);
        return result;
    }

    internal override async Task<string> ExecuteStringAsync(string methodName, object[] args = null)
    {
        // The script text starts with the method name followed by a lookup string.
        string script = string.Concat(methodName, StringLookup.hyy("", 63627));
        if (args != null)
        {
            for (int i = 0; i < args.Length; i++)
            {
                script += aox(args[i]);
                // The separator goes only between arguments, so two arguments get one separator
                // and none follows the last.
                if (i < args.Length - 1)
                {
                    script += StringLookup.hyy("", 60286);
                }
            }
        }

        script += StringLookup.hyy("", 57831);
        string result = await this.map.ibw.ExecuteScriptAsync(script);
        return result;
    }
}
