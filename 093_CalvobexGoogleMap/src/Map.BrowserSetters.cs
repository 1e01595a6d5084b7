/*
 * Forwards map settings from the WPF control to the hosted browser page. Each private method first
 * runs EnsureBrowserReady and then awaits a script function, whose name ScriptNames.Get looks up
 * from a numeric id, passing one argument.
 */
using System.Threading.Tasks;

#pragma warning disable 1591

namespace Calvobex.GoogleMap
{

    /// <summary>
    /// Map
    /// </summary>
    public partial class Map : System.Windows.Controls.UserControl, System.Windows.Markup.IComponentConnector
    {

        private async Task userLanguageAsync(double mdistance)
        {
            this.EnsureBrowserReady();
            await this.browser.InvokeFunctionAsync(ScriptNames.Get(25910), mdistance);
        }

        private async Task onEnableMouseWheelScrollAsync(bool mbool)
        {
            this.EnsureBrowserReady();
            await this.browser.InvokeFunctionAsync(ScriptNames.Get(25972), mbool);
        }

        private async Task setMapTypeAsync(EMapTypeId mmapTypeId)
        {
            this.EnsureBrowserReady();
            // The enum is turned into its script form by MapTypeIdConverter before it is passed,
            // so the page gets that converted value and not the enum itself.
            await this.browser.InvokeFunctionAsync(ScriptNames.Get(25944), MapTypeIdConverter.ToScriptValue(mmapTypeId));
        }

        private async Task setZoomAsync(int mzoom)
        {
            this.EnsureBrowserReady();
            // Both bounds are inclusive. A value outside MinZoom to MaxZoom returns without
            // calling the script, so the request is dropped with no error, though the readiness
            // check above has already run.
            if (mzoom < MapConstants.MinZoom || mzoom > MapConstants.MaxZoom) return;
            await this.browser.InvokeFunctionAsync(ScriptNames.Get(26281), mzoom);
        }

        private async Task setStreetViewControlAsync(bool mbool)
        {
            this.EnsureBrowserReady();
            await this.browser.InvokeFunctionAsync(ScriptNames.Get(26249), mbool);
        }

        private async Task setFullscreenControlAsync(bool mbool)
        {
            this.EnsureBrowserReady();
            await this.browser.InvokeFunctionAsync(ScriptNames.Get(26348), mbool);
        }
    }
}

#pragma warning restore 1591
