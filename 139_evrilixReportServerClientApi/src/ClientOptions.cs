using System.Net.Http;

namespace evrilix.ReportServer.ClientApi
{
    /// <summary>
    /// This class is used to configure a <see cref="ReportServerClient"/> instance with additional settings.
    /// </summary>
    public class ClientOptions
    {
        /// <summary>
        /// Gets or sets the http authenticator that is used to authenticate requests made by the client at the Web API.
        /// </summary>
        /// <remarks>
        /// Setting an explicit value is only needed when Api Token Authentication is required.
        /// <para>
        /// Example usage:
        /// <code>
        /// client = new ReportServerClient(apiUrl,
        ///     new ClientOptions
        ///     {
        ///         Authentication = new ApiTokenAuthentication("mydevice", apitoken)
        ///     }))
        /// </code>
        /// </para>
        /// </remarks>
        public IHttpAuthenticator Authentication { internal get; set; }
    }
}
