using System.Net.Http;

namespace evrilix.ReportServer.ClientApi
{
    /// <summary>
    /// Implements <see cref="IHttpAuthenticator"/> by adding API Token Authentication headers to each request.
    /// </summary>
    public class ApiTokenAuthentication : IHttpAuthenticator
    {
        /// <summary>
        /// Holds the client id; the name differs from the constructor parameter but the value is
        /// the same.
        /// </summary>
        private readonly string _userId;
        private readonly string _clientToken;

        /// <summary>
        /// Initializes a new instance of the <see cref="ApiTokenAuthentication"/> class
        /// with the given client id and client token (api token) to be used for authentication on all requests.
        /// </summary>
        public ApiTokenAuthentication(string clientId, string clientToken)
        {
            _userId = clientId;
            _clientToken = clientToken;
        }

        /// <summary>
        /// This implementation does nothing.
        /// </summary>
        public void ApplyToHttpHandler(HttpClientHandler handler)
        {
        }

        /// <summary>
        /// Adds the authentication headers to the given <paramref name="request"/>.
        /// </summary>
        public void ApplyToRequest(HttpRequestMessage request)
        {
            // Headers.Add appends, so applying this twice to one request sends each header twice.
            request.Headers.Add("X-ReportServer-ClientId", _userId);
            request.Headers.Add("X-ReportServer-ClientToken", _clientToken);
        }
    }
}
