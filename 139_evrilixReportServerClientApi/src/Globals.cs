using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi
{
    internal static class Globals
    {
        /// <summary>The ID of objects not yet stored on the server.</summary>
        internal const string NULL_GUID = "00000000-0000-0000-0000-000000000000";
    }

    internal static class Parameters
    {
        /// <summary>
        /// Report parameters as URL query parameters "name=value&amp;…", both escaped; dates in the sortable "s"
        /// format as ReportParameter.SetValue writes them, null as an empty value. No parameters give "".
        /// </summary>
        internal static string GetUrlParamsForReportParameters(IDictionary<string, object> parameters)
        {
            return string.Join("&", parameters.Select(p => Uri.EscapeDataString(p.Key) + "=" + Uri.EscapeDataString(
                p.Value is DateTime date ? date.ToString("s", CultureInfo.InvariantCulture) : Convert.ToString(p.Value, CultureInfo.InvariantCulture) ?? "")));
        }
    }

    internal static class HttpResponseExtensions
    {
        /// <summary>
        /// Throws for a response without success status, with the status and the server's message (the body).
        /// </summary>
        internal static async Task ThrowForHttpErrorAsync(this HttpResponseMessage response)
        {
            if (response.IsSuccessStatusCode) return;
            var body = response.Content == null ? "" : await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            throw new HttpRequestException($"{(int)response.StatusCode} {response.ReasonPhrase}: {body} (request: {response.RequestMessage?.Method} {response.RequestMessage?.RequestUri})");
        }
    }

    /// <summary>
    /// A report task that the server ran failed: the first line of its answer is the message, the rest the details.
    /// </summary>
    public class TaskFailedException : Exception
    {
        public string ErrorDetails { get; private set; }

        public TaskFailedException(string errorDetails, string message) : base(message)
        {
            ErrorDetails = errorDetails;
        }
    }
}
