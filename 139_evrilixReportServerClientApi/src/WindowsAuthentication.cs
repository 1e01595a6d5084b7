using System.Net.Http;

namespace evrilix.ReportServer.ClientApi
{
    /// <summary>
    /// Implements <see cref="IHttpAuthenticator"/> by configuring the default <see cref="System.Net.Http.HttpClientHandler"/>
    /// to use integrated Windows authentication.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Notes:
    /// <list type="bullet">
    /// <item>Only works when installed on windows (on desktop .net framework)</item>
    /// <item>Windows authentication must be configured on the target server</item>
    /// </list>
    /// </para>
    /// </remarks>
    public class WindowsAuthentication : IHttpAuthenticator
    {
        /// <summary>
        /// Sets <see cref="HttpClientHandler.UseDefaultCredentials"/> to true for the given <paramref name="handler"/>.
        /// </summary>
        public void ApplyToHttpHandler(HttpClientHandler handler)
        {
            // Windows login is set on the handler rather than per request, so it covers every
            // request sent through clients built from this handler; it has to be applied before
            // that client is created.
            handler.UseDefaultCredentials = true;
        }

        /// <summary>
        /// This implementation does nothing.
        /// </summary>
        public void ApplyToRequest(HttpRequestMessage request)
        {
        }
    }
}
