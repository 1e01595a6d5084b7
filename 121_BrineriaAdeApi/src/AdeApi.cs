using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;

namespace Brineria.Ade.Api
{
    /// <summary>
    /// Client der Ade-Api: verbindet die Applikation mit dem Katalog (Startseite oder Katalog im Browser) und fordert Exporte an.
    /// Aufrufe gehen als GET an {apiUrl}/{apiVersion}/connect|export|disconnect, die Antwort ist JSON.
    /// </summary>
    public class AdeApi
    {
        /// <summary>
        /// Schema der Callback-Uris, die die Katalogseite statt einer Navigation aufruft (adeapi://export?source=marked)
        /// </summary>
        public const string CallbackUriScheme = "adeapi";

        /// <summary>
        /// The trailing '/' is trimmed so Call's "{0}/{1}/{2}" format yields single slashes.
        /// </summary>
        private readonly string mApiUrl;
        private readonly string mSoftwareId;
        private readonly string mApiVersion;
        private readonly AdeApiLoggerBase mLogger;
        /// <summary>
        /// Written only by Call, from an answer's "session" field, and cleared by a successful
        /// Disconnect; null means not connected.
        /// </summary>
        private string mSessionId;

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="apiUrl">Basis-Url der Ade-Api</param>
        /// <param name="softwareId">Kennung der Software</param>
        /// <param name="apiVersion">Version der Api (<see cref="AdeApiVersion"/>)</param>
        /// <param name="logger">Der Logger</param>
        public AdeApi(string apiUrl, string softwareId, string apiVersion, AdeApiLoggerBase logger)
        {
            mApiUrl = apiUrl.TrimEnd('/');
            mSoftwareId = softwareId;
            mApiVersion = apiVersion;
            mLogger = logger;
        }

        /// <summary>
        /// True, solange eine Verbindung (Sitzung) besteht
        /// </summary>
        public bool IsConnected
        {
            get { return mSessionId != null; }
        }

        /// <summary>
        /// Anzeigemodus der letzten Verbindung
        /// </summary>
        public AdeCatalogViewMode ViewMode { get; private set; }

        /// <summary>
        /// Die Seite, die der Browser nach dem Verbinden öffnet
        /// </summary>
        public Uri StartUpUri { get; private set; }

        public AdeApiResult ConnectStartPage(AdeCatalogViewMode viewMode, bool registerCallbackDragStart, bool registerCallbackExport, bool registerCallbackLocationChanged)
        {
            return Connect(viewMode, AdeStartLocation.StartPage, null, registerCallbackDragStart, registerCallbackExport, registerCallbackLocationChanged);
        }

        public AdeApiResult ConnectCatalog(AdeCatalogViewMode viewMode, string catalog, bool registerCallbackDragStart, bool registerCallbackExport, bool registerCallbackLocationChanged)
        {
            return Connect(viewMode, AdeStartLocation.Catalog, catalog, registerCallbackDragStart, registerCallbackExport, registerCallbackLocationChanged);
        }

        /// <summary>
        /// The callbacks become a comma list. For example, export plus locationchanged gives
        /// "callbacks=export,locationchanged", and none gives "callbacks=". Enum names are
        /// lower-cased, e.g. StartPage becomes "startpage".
        /// </summary>
        private AdeApiResult Connect(AdeCatalogViewMode viewMode, AdeStartLocation location, string catalog, bool registerCallbackDragStart, bool registerCallbackExport, bool registerCallbackLocationChanged)
        {
            var callbacks = new List<string>();
            if (registerCallbackDragStart) callbacks.Add("dragstart");
            if (registerCallbackExport) callbacks.Add("export");
            if (registerCallbackLocationChanged) callbacks.Add("locationchanged");
            var parameters = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("softwareid", mSoftwareId),
                new KeyValuePair<string, string>("location", location.ToString().ToLowerInvariant()),
                new KeyValuePair<string, string>("viewmode", viewMode.ToString().ToLowerInvariant()),
                new KeyValuePair<string, string>("callbacks", string.Join(",", callbacks)),
            };
            // Only ConnectCatalog passes a catalog, so a start-page connect sends no catalog
            // parameter.
            if (catalog != null) parameters.Add(new KeyValuePair<string, string>("catalog", catalog));

            // The answer's startUri becomes the ResultUri; the session id is captured inside Call.
            var result = Call("connect", parameters, a => a.StartUri);
            if (result.IsSuccess)
            {
                // Updated only on success, so a failed connect leaves the previous view mode and
                // start URI.
                ViewMode = viewMode;
                StartUpUri = result.ResultUri;
            }
            return result;
        }

        public AdeApiResult Disconnect()
        {
            if (!IsConnected) return NotConnected();
            // A disconnect answer has no address, so the selector returns null and ResultUri stays
            // null.
            var result = Call("disconnect", new[] { new KeyValuePair<string, string>("session", mSessionId) }, a => null);
            if (result.IsSuccess)
            {
                // On failure the session is kept, so Disconnect can be tried again.
                mSessionId = null;
                StartUpUri = null;
            }
            return result;
        }

        /// <summary>
        /// Fordert den Export an; ResultUri des Ergebnisses ist die Adresse der Exportdatei
        /// </summary>
        public AdeApiResult Export(AdeExportOptions options, AdeExportSource source)
        {
            if (!IsConnected) return NotConnected();
            var parameters = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("session", mSessionId),
                new KeyValuePair<string, string>("source", source.ToString().ToLowerInvariant()),
            };
            // The option pairs follow session and source in the query string.
            parameters.AddRange(options.ToParamList());
            return Call("export", parameters, a => a.ResultUri);
        }

        private AdeApiResult Call(string method, IEnumerable<KeyValuePair<string, string>> parameters, Func<ApiAnswer, string> resultUri)
        {
            // For example, URL "A", version "v1", method "export" and pairs session=s,
            // source=marked give "A/v1/export?session=s&source=marked". Values are escaped and
            // null becomes empty; keys are not escaped.
            var url = string.Format("{0}/{1}/{2}?{3}", mApiUrl, mApiVersion, method,
                string.Join("&", parameters.Select(p => p.Key + "=" + Uri.EscapeDataString(p.Value ?? string.Empty))));
            // The logged URL includes every parameter value, the session id among them.
            mLogger.DebugFormat("Request: {0}", url);
            string body;
            try
            {
                // DownloadString throws WebException on a non-success status, which sends control
                // to the catch blocks below.
                using (var client = new WebClient { Encoding = Encoding.UTF8 })
                {
                    body = client.DownloadString(url);
                }
            }
            catch (WebException ex) when (ex.Response is HttpWebResponse response)
            {
                // Der Server antwortet auch im Fehlerfall mit JSON (Fehlercode und Texte)
                using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
                {
                    // The error body is read as UTF-8 to recover the server's error code and
                    // texts.
                    body = reader.ReadToEnd();
                }
                mLogger.ErrorFormat("Response {0}: {1}", (int)response.StatusCode, body);
                var answer = ReadAnswer(body);
                // The server's nonzero errorCode wins over the HTTP status. For example, a 500
                // answer with no errorCode reports 500, and a missing errorText falls back to the
                // exception message.
                return Failure(answer.ErrorCode != 0 ? answer.ErrorCode : (int)response.StatusCode, answer.ErrorText ?? ex.Message,
                    answer.DisplayMessage, answer.DebugHints);
            }
            catch (WebException ex)
            {
                // Reached when there is no HTTP response, such as a refused connection or a
                // timeout; the URL is kept as the debug hint.
                mLogger.Error(ex.ToString());
                return Failure((int)AdeApiClientErrorCode.Communication, ex.Message, "Die Verbindung zu Ausschreiben.de ist fehlgeschlagen.", new[] { url });
            }
            mLogger.DebugFormat("Response: {0}", body);

            var result = ReadAnswer(body);
            // Any successful answer carrying a session replaces the stored one, including an
            // export answer.
            if (result.Session != null) mSessionId = result.Session;
            // The selector chooses which answer field becomes the result address for this method.
            var uri = resultUri(result);
            // A null or empty address gives a null ResultUri; otherwise the string must be an
            // absolute URI for new Uri.
            return new AdeApiResult { IsSuccess = true, ResultUri = string.IsNullOrEmpty(uri) ? null : new Uri(uri) };
        }

        /// <summary>
        /// Members missing from the JSON keep their defaults (null, or 0 for ErrorCode). Text that
        /// is not JSON becomes an answer with the Unknown code and the raw text as ErrorText.
        /// </summary>
        private static ApiAnswer ReadAnswer(string json)
        {
            try
            {
                using (var stream = new MemoryStream(Encoding.UTF8.GetBytes(json)))
                {
                    return (ApiAnswer)new DataContractJsonSerializer(typeof(ApiAnswer)).ReadObject(stream);
                }
            }
            catch (SerializationException)
            {
                return new ApiAnswer { ErrorCode = (int)AdeApiClientErrorCode.Unknown, ErrorText = json };
            }
        }

        private static AdeApiResult NotConnected()
        {
            // Built without any request; the display text is the fixed message passed here.
            return Failure((int)AdeApiClientErrorCode.NotConnected, "Not connected", "Es besteht keine Verbindung zu Ausschreiben.de.", null);
        }

        private static AdeApiResult Failure(int errorCode, string errorText, string displayMessage, IEnumerable<string> debugHints)
        {
            // When no display message is given, the error text is shown to the user.
            return new AdeApiResult
            {
                IsSuccess = false,
                ErrorCode = errorCode,
                ErrorText = errorText,
                DisplayMessage = displayMessage ?? errorText,
                DisplayTitle = "Ausschreiben.de - Fehler",
                DebugHints = debugHints,
            };
        }

        /// <summary>
        /// One shape serves connect, export, disconnect and error bodies, with each property bound
        /// to its JSON key.
        /// </summary>
        [DataContract]
        private class ApiAnswer
        {
            [DataMember(Name = "session")] public string Session { get; set; }
            [DataMember(Name = "startUri")] public string StartUri { get; set; }
            [DataMember(Name = "resultUri")] public string ResultUri { get; set; }
            [DataMember(Name = "errorCode")] public int ErrorCode { get; set; }
            [DataMember(Name = "errorText")] public string ErrorText { get; set; }
            [DataMember(Name = "displayMessage")] public string DisplayMessage { get; set; }
            [DataMember(Name = "debugHints")] public string[] DebugHints { get; set; }
        }

        #region Callbacks der Webseite

        /// <summary>
        /// Callback-Methode des Scripting-Objekts (export, dragstart, locationchanged); Unbekanntes ergibt None
        /// </summary>
        public static AdeCallbackType GetCallbackType(string method)
        {
            // Matching ignores case and null is treated as empty, so "EXPORT" is Export and null
            // is None.
            switch ((method ?? string.Empty).ToLowerInvariant())
            {
                case "export": return AdeCallbackType.Export;
                case "dragstart": return AdeCallbackType.DragStart;
                case "locationchanged": return AdeCallbackType.LocationChanged;
                default: return AdeCallbackType.None;
            }
        }

        /// <summary>
        /// Callback-Methode einer Navigation: adeapi://{methode}?…, jede andere Uri ergibt None
        /// </summary>
        public static AdeCallbackType GetCallbackType(Uri uri)
        {
            if (uri == null || !string.Equals(uri.Scheme, CallbackUriScheme, StringComparison.OrdinalIgnoreCase)) return AdeCallbackType.None;
            return GetCallbackType(uri.Host);
        }

        /// <summary>
        /// Exportquelle aus dem Callback (list, marked, current, position)
        /// </summary>
        public static AdeExportSource GetExportSourceCallbackValue(string value)
        {
            AdeExportSource source;
            // TryParse also accepts numbers such as "7", so IsDefined rejects values outside the
            // enum. Names are matched ignoring case, so "Marked" parses.
            if (!Enum.TryParse(value, true, out source) || !Enum.IsDefined(typeof(AdeExportSource), source))
            {
                // Unlike the location helpers, an unknown source throws instead of falling back to
                // a default.
                throw new ArgumentException("Unbekannte Exportquelle: " + value, nameof(value));
            }
            return source;
        }

        /// <summary>
        /// Location aus dem Callback (startpage, catalog, news, myaccount), sonst Unkown
        /// </summary>
        public static AdeLocation GetLocationCallbackValue(string value)
        {
            AdeLocation location;
            // Null, unknown names and undefined numbers all give Unkown.
            if (Enum.TryParse(value, true, out location) && Enum.IsDefined(typeof(AdeLocation), location)) return location;
            return AdeLocation.Unkown;
        }

        /// <summary>
        /// Location aus dem Parameter "location" einer Callback-Uri (adeapi://locationchanged?location=catalog)
        /// </summary>
        public static AdeLocation GetLocationCallbackValue(Uri uri)
        {
            // Each pair is split at its first '=' only, and the key must be exactly "location"
            // (case matters); the first such pair wins. For example, "?x=1&location=catalog" gives
            // "catalog", which is then unescaped and parsed.
            var pair = uri.Query.TrimStart('?').Split('&').Select(p => p.Split(new[] { '=' }, 2))
                .FirstOrDefault(p => p.Length == 2 && p[0] == "location");
            // Without a location parameter, null is passed on, which gives Unkown.
            return GetLocationCallbackValue(pair == null ? null : Uri.UnescapeDataString(pair[1]));
        }

        #endregion
    }
}
