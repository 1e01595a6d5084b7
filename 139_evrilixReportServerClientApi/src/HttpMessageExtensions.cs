/*
 * Extension methods that carry per-request state in the request's Properties dictionary. The
 * HttpClient, the API client and an optional cancellation token are stored there under fixed keys
 * before sending. SendAsync, SetJsonContent and DeserializeTo read those entries back. The setters
 * return the same request so calls can be chained, and the API client entry must be set before
 * SetJsonContent is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace evrilix.ReportServer.ClientApi
{
    internal static class HttpMessageExtensions
    {
        internal const string REQUEST_PROPERTY_HTTPCLIENT = "DefaultHttpClient";
        internal const string REQUEST_PROPERTY_APICLIENT = "ApiClient";

        /// <summary>
        /// Sends the request with the <see cref="HttpClient"/> stored in the request properties,
        /// using the cancellation token stored there when one was set.
        /// </summary>
        public static async Task<HttpResponseMessage> SendAsync(this HttpRequestMessage request)
        {
            // The indexer throws KeyNotFoundException when no HttpClient was stored under this
            // key, so that entry must be added before sending.
            HttpClient client = request.Properties[REQUEST_PROPERTY_HTTPCLIENT] as HttpClient;

            object token;
            // The entry exists only after SetCancellationToken has run, which uses this same key
            // string.
            if (request.Properties.TryGetValue("CmbtCancelToken", out token))
            {
                // Unboxes the stored value, so the entry must hold a CancellationToken and nothing
                // else.
                CancellationToken cancelToken = (CancellationToken)token;
                return await client.SendAsync(request, cancelToken);
            }
            return await client.SendAsync(request);
        }

        public static async Task<T> DeserializeTo<T>(this HttpResponseMessage response)
        {
            IEnumerable<string> contentTypes;
            // A response without a content-type header fails here, before its body is read.
            if (!response.Content.Headers.TryGetValues("content-type", out contentTypes))
            {
                throw new InvalidOperationException(
                    $"Cannot deserialize type '{typeof(T).Name}', because the content type was not specified in the response. Request was: {response.RequestMessage.RequestUri}.");
            }

            // Take newtonsoft settings from request when available
            // otherwise take the default settings
            object client;
            JsonSerializerSettings settings;
            // Responses whose request has no API client entry fall back to Newtonsoft's default
            // settings.
            if (response.RequestMessage.Properties.TryGetValue(REQUEST_PROPERTY_APICLIENT, out client))
            {
                settings = (client as IReportServerClientInternal).DefaultJsonSerializerSettings;
            }
            else
            {
                settings = new JsonSerializerSettings();
            }

            var contentType = contentTypes.FirstOrDefault();

            // A prefix match accepts values such as "application/json; charset=utf-8", in any
            // letter case.
            if (contentType.StartsWith("application/json", StringComparison.OrdinalIgnoreCase))
            {
                string json = await response.Content.ReadAsStringAsync();
                return JsonConvert.DeserializeObject<T>(json, settings);
            }

            throw new InvalidOperationException(
                $"Cannot deserialize response because the content type '{contentType}' is not supported. Request was: {response.RequestMessage.RequestUri}.");
        }

        public static HttpRequestMessage SetCancellationToken(this HttpRequestMessage request, CancellationToken cancelToken)
        {
            // Setting the token again overwrites the earlier one.
            request.Properties["CmbtCancelToken"] = cancelToken;
            return request;
        }

        public static HttpRequestMessage SetJsonContent<T>(this HttpRequestMessage request, T content)
        {
            // Uses the API client's serializer settings, so the request must already carry that
            // entry.
            var client = request.Properties[REQUEST_PROPERTY_APICLIENT] as IReportServerClientInternal;
            request.Content = new StringContent(
                JsonConvert.SerializeObject(content, client.DefaultJsonSerializerSettings),
                Encoding.UTF8,
                "application/json");
            return request;
        }

        public static HttpRequestMessage RequireJsonResponse(this HttpRequestMessage request)
        {
            // Clearing first leaves JSON as the only accepted media type.
            request.Headers.Accept.Clear();
            request.Headers.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
            return request;
        }
    }
}
