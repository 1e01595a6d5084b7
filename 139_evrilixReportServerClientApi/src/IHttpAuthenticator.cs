using System.Net.Http;

namespace evrilix.ReportServer.ClientApi
{
	/// <summary>
	/// Represents an object that can apply authentication settings to one HTTP request or handler. 
	/// </summary>
	public interface IHttpAuthenticator
	{
		/// <summary>
		/// Applies the authentication settings to the HTTP handler.
		/// </summary>
		/// <param name="handler">The handler that controls a HTTP session. </param>
		void ApplyToHttpHandler(HttpClientHandler handler);

		/// <summary>
		/// Applies the authentication settings to a HTTP request.
		/// </summary>
		/// <param name="request">The request to authenticate. </param>
		void ApplyToRequest(HttpRequestMessage request);
	}
}
