/*
 * Exposes map auto-complete settings and results by sending each setting through a remote control
 * connection and reading found counts from a map script bridge. Each setter stores the new value
 * in a local field before sending it. Getters refresh that field only while the connection reports
 * itself connected, so a disconnected caller gets the last value set or read. Completion results
 * come in through RaiseAutoCompleteEnd and go out to subscribers as the AutoCompleteEnd event.
 */
namespace Calvobex.GoogleMap.AutoComplete
{
    using System;
    using System.Threading.Tasks;

    public class AutoCompleteService
    {
        private readonly MapScriptBridge mapBridge;
        private readonly RemoteControlProxy remoteControl;
        /// <summary>
        /// These fields cache the last known values; the draw flags start as true for addresses and
        /// false for routes, and getters return those defaults until a connected read replaces
        /// them.
        /// </summary>
        private bool findAddressEnable = true;
        private bool drawFoundAddressEnable = true;
        private int foundAddressCount;
        private bool findRouteEnable;
        private bool drawFoundRouteEnable;
        private int foundRouteCount;

        public event EventHandler<AutoCompleteEndEventArgs> AutoCompleteEnd;

        internal AutoCompleteService(
            MapScriptBridge mapBridge,
            RemoteControlProxy remoteControl)
        {
            this.mapBridge = mapBridge;
            this.remoteControl = remoteControl;
        }

        /// <summary>
        /// The integer status is cast straight to the enum without a range check, so an unnamed
        /// value passes through unchanged to subscribers.
        /// </summary>
        internal void RaiseAutoCompleteEnd(string text, int queryStatus)
        {
            if (this.AutoCompleteEnd != null)
            {
                this.AutoCompleteEnd(this,
                    new AutoCompleteEndEventArgs(PlaceResultParser.ParsePlaceResult(0, text), (Calvobex.GoogleMap.Places.PlacesQueryStatusOption)queryStatus));
            }
        }

        public void SetFindAddressEnable(
            bool enable)
        {
            this.remoteControl.Connection.EnsureInitialized();
            // EnsureInitialized runs first, so if it throws, the cached field keeps its old value;
            // otherwise the assignment updates the cache and passes the same value on.
            remoteControl.SetFlagFourteen(findAddressEnable = enable);
        }

        public async Task<bool> GetDrawFoundAddressEnableAsync()
        {
            if (this.remoteControl.Connection.IsConnected)
            {
                // While disconnected this returns the cached value, so after
                // SetDrawFoundAddressEnable(false) it yields false without any remote call.
                this.drawFoundAddressEnable = await this.remoteControl.GetFlagSevenAsync();
            }
            return this.drawFoundAddressEnable;
        }

        public void SetDrawFoundAddressEnable(
            bool enable)
        {
            this.remoteControl.Connection.EnsureInitialized();
            remoteControl.SetFlagFifteen(drawFoundAddressEnable = enable);
        }

        public async Task<int> GetFoundAddressCountAsync()
        {
            if (this.remoteControl.Connection.IsConnected)
            {
                // The count stays 0 until a read happens while connected.
                this.foundAddressCount = await this.mapBridge.GetCountAsync();
            }
            return this.foundAddressCount;
        }

        public void SetFindRouteEnable(
            bool enable)
        {
            this.remoteControl.Connection.EnsureInitialized();
            remoteControl.SetFlagSixteen(findRouteEnable = enable);
        }

        public async Task<bool> GetDrawFoundRouteEnableAsync()
        {
            if (this.remoteControl.Connection.IsConnected)
            {
                this.drawFoundRouteEnable = await this.remoteControl.GetFlagNineAsync();
            }
            return this.drawFoundRouteEnable;
        }

        public void SetDrawFoundRouteEnable(
            bool enable)
        {
            this.remoteControl.Connection.EnsureInitialized();
            remoteControl.SetFlagSeventeen(drawFoundRouteEnable = enable);
        }

        public async Task<int> GetFoundRouteCountAsync()
        {
            if (this.remoteControl.Connection.IsConnected)
            {
                this.foundRouteCount = await this.mapBridge.GetRouteCountAsync();
            }
            return this.foundRouteCount;
        }

        public void RemoveAllFoundAddresses()
        {
            // Removal checks that the script host is initialized, not the remote connection used
            // by the setters.
            this.mapBridge.ScriptHost.EnsureInitialized();
            mapBridge.RefreshView();
        }

        public void RemoveFoundAddress(
            int index)
        {
            this.mapBridge.ScriptHost.EnsureInitialized();
            mapBridge.SetFlag(index);
        }

        public void RemoveAllFoundRoutes()
        {
            this.mapBridge.ScriptHost.EnsureInitialized();
            mapBridge.ClearView();
        }

        public void RemoveFoundRoute(
            int index)
        {
            this.mapBridge.ScriptHost.EnsureInitialized();
            mapBridge.SetOption(index);
        }
    }
}
