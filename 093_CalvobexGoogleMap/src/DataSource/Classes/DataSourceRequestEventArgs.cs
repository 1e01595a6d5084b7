using System;
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.SupportClasses;

#region Additional Namespaces
#endregion


namespace Calvobex.GoogleMap.DataSource.Classes
{
    /// <summary>
    /// Class that is used to provide the values of a request to a remote data source.
    /// </summary>
    internal class DataSourceRequestEventArgs : EventArgs
    {
        /// <summary>
        /// These fields hold the request exactly as given. Nothing is checked here, so null or
        /// empty values reach the sender, which rejects empty values.
        /// </summary>
        private string _serverUrl;
        private string _withWho;
        private string _withWhat;
        private WebProxyServer _proxy;


        /// <summary>
        /// The URL of the remote data source
        /// </summary>
        internal string serverUrl { get { return _serverUrl; } set { _serverUrl = value; } }

        /// <summary>
        /// The first value of the request
        /// </summary>
        internal string withWho { get { return _withWho; } set { _withWho = value; } }

        /// <summary>
        /// The second value of the request
        /// </summary>
        internal string withWhat { get { return _withWhat; } set { _withWhat = value; } }

        /// <summary>
        /// The web proxy server to be used when contacting the remote data source
        /// </summary>
        internal WebProxyServer proxy { get { return _proxy; } set { _proxy = value; } }


        /// <summary>
        /// Constructor for holding the values of a request to a remote data source
        /// </summary>
        /// <param name="url">The URL of the remote data source</param>
        /// <param name="who">The first value of the request</param>
        /// <param name="what">The second value of the request</param>
        /// <param name="p">The web proxy server to be used</param>
        internal DataSourceRequestEventArgs(string url, string who, string what, WebProxyServer p)
        {
            // The values are assigned through the property setters. The setters only store them,
            // so the constructor has no extra rules.
            serverUrl = url;
            withWho = who;
            withWhat = what;
            proxy = p;
        }
    }
}
