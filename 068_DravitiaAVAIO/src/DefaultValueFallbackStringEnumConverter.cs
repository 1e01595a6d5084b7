using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using System;

namespace Dravitia.AVA.IO
{
    /// <summary>
    /// Catches JsonSerializationException and returns the default value.
    /// This is used for backwards compability, so new enum members can be added without
    /// breaking compability. 
    /// </summary>
    public class DefaultValueFallbackStringEnumConverter : StringEnumConverter
    {
        /// <summary>
        /// Only a failed read is swallowed, so an unknown member name in older or newer JSON does
        /// not abort the whole document.
        /// </summary>
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            try
            {
                return base.ReadJson(reader, objectType, existingValue, serializer);
            }
            catch (JsonSerializationException)
            {
                // The boxed int zero stands for the enum's first value, that is its default
                // member, and not for a specific named member.
                return default(int);
            }
        }
    }
}
