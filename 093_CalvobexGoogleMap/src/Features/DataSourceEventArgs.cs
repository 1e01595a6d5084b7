using System;
using Calvobex.GoogleMap.Exceptions;

#region Additional Namespaces
#endregion


namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// Class that is used to provide the remote data source and the proxy with which to reach it.
    /// </summary>
    internal class DataSourceEventArgs : EventArgs
    {
        /// <summary>
        /// Only the server address and proxy are carried here. A null proxy means the sender posts
        /// directly without one.
        /// </summary>
        private string _serverUrl;
        private WebProxyServer _proxy;

        /// <summary>
        /// The URL of the remote data source
        /// </summary>
        internal string serverUrl { get { return _serverUrl; } set { _serverUrl = value; } }

        /// <summary>
        /// The web proxy server to be used when contacting the remote data source
        /// </summary>
        internal WebProxyServer proxy { get { return _proxy; } set { _proxy = value; } }



        /// <summary>
        /// Constructor for a class to be used to pass the remote data source and its proxy.
        /// </summary>
        /// <param name="url">The URL of the remote data source.</param>
        /// <param name="p">The web proxy server to be used.</param>
        internal DataSourceEventArgs(string url, WebProxyServer p)
        {
            // The values are stored as given. Nothing is validated, so a null url or proxy passes
            // through to the consumer.
            serverUrl = url;
            proxy = p;
        }
    }
}
