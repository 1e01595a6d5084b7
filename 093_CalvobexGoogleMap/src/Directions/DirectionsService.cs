using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Public Access Class:
    /// It is a directions service object that allows two-way data communication with the Javascript side.<para />
    /// You can get this object using CalvobexMapControl.Libraries.DirectionsService.<para />
    /// </summary>
    public sealed class DirectionsService
    {
        /// <summary>
        /// Called first by every public member, so all access is checked before touching the script
        /// side or the local list.
        /// </summary>
        private readonly Action verifyAccess;
        private readonly Factory.Javascript javascript;
        /// <summary>
        /// Local copy of calculated routes, read by index; indices shift down after RemoveAt, so
        /// callers must re-query the count after removing.
        /// </summary>
        private List<DirectionsResult> directionsResults;
        internal List<DirectionsResult> DirectionsResults { get => directionsResults; private set => directionsResults = value; }
        internal DirectionsService(Action verifyAccess, Factory.Javascript javascript)
        {
            this.verifyAccess = verifyAccess;
            this.javascript = javascript;
            // Starts empty, so the count is zero until routes are added.
            DirectionsResults = new List<DirectionsResult>();
        }
        /// <summary>
        /// Public method:
        /// Calculate a route asynchronously based on the DirectionsRequest entered as a factor.<para />
        /// This method is intended to provide routes directly to users without using the Javascript DirectionRenderer object.<para />
        /// Due to the nature of asynchronous methods, it is recommended that you use an event handler instead of awaiting for it to complete.<para />
        /// Please use CalvobexMapControl.Libraries.DirectionsService.GetDirectionsResult(index) to retrieve the called route.<para />
        /// </summary>
        public async Task BeginDirectionsServiceAsync(DirectionsRequest request)
        {
            verifyAccess();
            // The request is serialized before the call so the script receives it as JSON text.
            string json = request.Serialize(0U);
            await javascript.ExecuteScriptAsync(StringResources.Get(28871), json);
            return;
        }
        /// <summary>
        /// Public method: 
        /// Return a value indicating whether the autoRouteDisplay property of DirectionsRenderer object attached to the map is true or false.<para />
        /// </summary>
        public async Task<bool> GetAutoDisplayRoutesEnableAsync()
        {
            verifyAccess();
            bool result = await javascript.ExecuteScriptBoolAsync(StringResources.Get(28799));
            return result;
        }
        /// <summary>
        /// Public method: 
        /// Change the autoRouteDisplay property of the DirectionsRenderer object attached to the map.<para />
        /// Basically, it is automatically given in the process of calculating the asynchronous route, so you don't need to call it.<para />
        /// you can use it if you really need it for the functional part you want to implement.<para />
        /// </summary>
        public async Task SetAutoDisplayRoutesEnableAsync(bool enable)
        {
            verifyAccess();
            string json = await javascript.ExecuteScriptAsync(StringResources.Get(29048), enable);
            return;
        }
        /// <summary>
        /// Public method:
        /// Get the number of routes that have been calculated.<para />
        /// </summary>
        public int GetAutoDisplayRoutesCount()
        {
            verifyAccess();
            // Reflects only the local list, without asking the script side.
            return DirectionsResults.Count;
        }
        /// <summary>
        /// Public method:
        /// Get the DirectionResult object of the specified index among the route calculated.
        /// </summary>
        public DirectionsResult GetAutoDisplayRoutesDirectionsResult(int index)
        {
            verifyAccess();
            // Throws ArgumentOutOfRangeException when index is negative or not below
            // GetAutoDisplayRoutesCount().
            return DirectionsResults[index];
        }
        /// <summary>
        /// Public method: Remove the specified index Route.<para />
        /// </summary>
        public async Task RemoveAutoDisplayRouteAsync(int index)
        {
            verifyAccess();
            string json = await javascript.ExecuteScriptAsync(StringResources.Get(28933), index);
            // The script call is awaited before the local entry is cleared and removed, so both
            // sides drop the same index; an out-of-range index throws only after the script has
            // already run.
            DirectionsResults[index].Clear();
            DirectionsResults.RemoveAt(index);
            return;
        }
        /// <summary>
        /// Public method: Remove all routes.<para />
        /// </summary>
        public async Task RemoveAllAutoDisplayRoutesAsync()
        {
            verifyAccess();
            string json = await javascript.ExecuteScriptAsync(StringResources.Get(29177));
            // Each result is cleared before the list is emptied, so no removed result keeps its
            // content.
            foreach (DirectionsResult result in DirectionsResults)
            {
                result.Clear();
            }
            DirectionsResults.Clear();
            return;
        }
    }
}
