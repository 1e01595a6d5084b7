/*
 * Parses a JSON string with Json.NET into an untyped object and holds camel-case serializer
 * settings.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

internal static class JsonHelper
{
    #region Fields

    private static readonly JsonSerializerSettings SerializerSettings;

    #endregion Fields

    #region Constructors

    static JsonHelper()
    {
        SerializerSettings = new JsonSerializerSettings
        {
            ContractResolver = new CamelCasePropertyNamesContractResolver()
        };
    }

    #endregion Constructors

    #region Methods

    /// <summary>
    /// Json.NET returns an untyped result here, such as a JObject for a JSON object.
    /// </summary>
    internal static object DeserializeJson(string inputString) =>
        JsonConvert.DeserializeObject(inputString);

    #endregion Methods
}
