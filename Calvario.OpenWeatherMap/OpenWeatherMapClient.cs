/*
 * Fetches a daily forecast and weather icons over HTTP and turns the JSON into the contract's
 * interfaces. GetDailyForecastAsync builds the query from BaseUrl and the key, language and units
 * given to the constructor, and throws on a non-success status. It then maps "city" and every
 * "list" entry through JObject, putting 0 or null where a field is missing.
 * GetWeatherIconDataAsync returns the PNG bytes unchanged. All instances send through one static
 * HttpClient.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using Calvario.OpenWeatherMap.Contract.Consts;
using Calvario.OpenWeatherMap.Contract.DataClasses;
using Newtonsoft.Json.Linq;

namespace Calvario.OpenWeatherMap.Contract.Consts
{
    /// <summary>The icon set the caller asks for (the web API serves one set; the style is passed on as asked).</summary>
    public enum WeatherIconStyle { Colored, FlatIcons, Minimalistic }
}

namespace Calvario.OpenWeatherMap.Contract.DataClasses
{
    /// <summary>
    /// Min and Max are 0 when the response leaves them out.
    /// </summary>
    public interface ITemperature { double Min { get; } double Max { get; } }
    public interface IWeatherCondition { string Description { get; } string Icon { get; } }

    /// <summary>One day of the daily forecast; times in UTC.</summary>
    public interface IDayForecast
    {
        /// <summary>
        /// Dt, Sunrise and Sunset are the Unix epoch when the response has no value.
        /// </summary>
        DateTime Dt { get; }
        DateTime Sunrise { get; }
        DateTime Sunset { get; }
        ITemperature Temp { get; }
        /// <summary>
        /// Pop is 0 when the response has no "pop".
        /// </summary>
        double Pop { get; }
        /// <summary>
        /// Weather is null when the entry has no "weather" array.
        /// </summary>
        IEnumerable<IWeatherCondition> Weather { get; }
    }

    /// <summary>
    /// Timezone is 0 when the response has no value.
    /// </summary>
    public class City { public string Name { get; set; } public int Timezone { get; set; } }

    public class DailyForecast
    {
        public City City { get; set; }
        /// <summary>
        /// List is null when the response has no "list".
        /// </summary>
        public List<IDayForecast> List { get; set; }
    }

    /// <summary>
    /// These classes are filled only by GetDailyForecastAsync; callers see them through the
    /// interfaces.
    /// </summary>
    internal class Temperature : ITemperature { public double Min { get; set; } public double Max { get; set; } }
    internal class WeatherCondition : IWeatherCondition { public string Description { get; set; } public string Icon { get; set; } }
    internal class DayForecast : IDayForecast
    {
        public DateTime Dt { get; set; }
        public DateTime Sunrise { get; set; }
        public DateTime Sunset { get; set; }
        public ITemperature Temp { get; set; }
        public double Pop { get; set; }
        public IEnumerable<IWeatherCondition> Weather { get; set; }
    }
}

namespace Calvario.OpenWeatherMap
{
    /// <summary>
    /// Client of the OpenWeatherMap web API: GET data/2.5/forecast/daily (lat, lon, cnt, appid, lang, units) and the
    /// icons img/wn/ICON.png (ICON@2x.png large). The base address is the appSetting OpenWeatherMapBaseUrl, else
    /// https://api.openweathermap.org/.
    /// </summary>
    public class OpenWeatherMapClient
    {
        /// <summary>
        /// A single static client serves every instance and request.
        /// </summary>
        private static readonly HttpClient Http = new HttpClient();
        private readonly string _apiKey, _language, _units;

        /// <summary>
        /// The values are stored as given and sent with every forecast request.
        /// </summary>
        public OpenWeatherMapClient(string apiKey, string language, string units)
        {
            _apiKey = apiKey; _language = language; _units = units;
        }

        /// <summary>The web API's address (ending in "/"): the appSetting OpenWeatherMapBaseUrl, else the public service.</summary>
        public static string BaseUrl { get; set; } =
            (ConfigurationManager.AppSettings["OpenWeatherMapBaseUrl"] ?? "https://api.openweathermap.org/").TrimEnd('/') + "/";

        /// <summary>
        /// Seconds since the Unix epoch become a UTC DateTime, for example 86400 one day after the
        /// epoch; a missing or null token counts as 0.
        /// </summary>
        private static DateTime FromUnix(JToken t) => DateTimeOffset.FromUnixTimeSeconds((long?)t ?? 0).UtcDateTime;

        public async Task<DailyForecast> GetDailyForecastAsync(double lat, double lon, int count)
        {
            // Invariant culture keeps the decimal point a "." whatever the thread's culture, so
            // 52.5 never becomes "52,5"; key, language and units are escaped for the query string.
            string url = BaseUrl + "data/2.5/forecast/daily?lat=" + lat.ToString(System.Globalization.CultureInfo.InvariantCulture)
                + "&lon=" + lon.ToString(System.Globalization.CultureInfo.InvariantCulture) + "&cnt=" + count
                + "&appid=" + Uri.EscapeDataString(_apiKey) + "&lang=" + Uri.EscapeDataString(_language) + "&units=" + Uri.EscapeDataString(_units);
            using (var response = await Http.GetAsync(url).ConfigureAwait(false))
            {
                // A non-success status throws HttpRequestException before any parsing.
                response.EnsureSuccessStatusCode();
                var json = JObject.Parse(await response.Content.ReadAsStringAsync().ConfigureAwait(false));
                // Missing "city" gives a null City, and missing "temp" gives a null Temp; the
                // numbers fall back to 0.
                return new DailyForecast
                {
                    City = json["city"] == null ? null : new City { Name = (string)json["city"]["name"], Timezone = (int?)json["city"]["timezone"] ?? 0 },
                    List = json["list"]?.Select(d => (IDayForecast)new DayForecast
                    {
                        // All three times go through FromUnix, so they are UTC.
                        Dt = FromUnix(d["dt"]),
                        Sunrise = FromUnix(d["sunrise"]),
                        Sunset = FromUnix(d["sunset"]),
                        Temp = d["temp"] == null ? null : new Temperature { Min = (double?)d["temp"]["min"] ?? 0, Max = (double?)d["temp"]["max"] ?? 0 },
                        Pop = (double?)d["pop"] ?? 0,
                        Weather = d["weather"]?.Select(w => (IWeatherCondition)new WeatherCondition { Description = (string)w["description"], Icon = (string)w["icon"] }).ToList()
                    }).ToList()
                };
            }
        }

        /// <summary>The PNG of a weather icon (e.g. "10d"); large = the double-size icon.</summary>
        public async Task<byte[]> GetWeatherIconDataAsync(string iconId, bool large, WeatherIconStyle style)
        {
            using (var response = await Http.GetAsync(BaseUrl + "img/wn/" + Uri.EscapeDataString(iconId) + (large ? "@2x" : "") + ".png").ConfigureAwait(false))
            {
                response.EnsureSuccessStatusCode();
                // The body is returned as raw bytes.
                return await response.Content.ReadAsByteArrayAsync().ConfigureAwait(false);
            }
        }
    }
}
