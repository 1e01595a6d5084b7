/*
 * Example: {"Prices":{"a":[[]],"b":[[1]]}} becomes {"Prices":{"a":[],"b":[[1]]}}, because only an
 * outer array that holds exactly one empty array is replaced. Only the property names listed for
 * objectType in _dictionaryPropertiesByType are inspected.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Linq;

namespace Dravitia.AVA.IO
{
    public partial class EmptyArrayDictionaryConverter
    {
        /// <summary>
        /// Reads the object, turning a dictionary entry written as [[]] into the empty list [], and fills
        /// the target through the serializer's own contract.
        /// </summary>
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // A JSON null has to be handled first, because JObject.Load needs an object token.
            if (reader.TokenType == JsonToken.Null)
            {
                return null;
            }

            var jObject = JObject.Load(reader);
            foreach (var propertyName in _dictionaryPropertiesByType[objectType])
            {
                // A property that is missing or is not a JSON object is skipped.
                if (jObject[propertyName] is JObject dictionary)
                {
                    foreach (var entry in dictionary.Properties().ToList())
                    {
                        if (entry.Value is JArray outer && outer.Count == 1 && outer[0] is JArray inner && inner.Count == 0)
                        {
                            entry.Value = new JArray();
                        }
                    }
                }
            }

            // When no existing instance is given, objectType needs a public parameterless
            // constructor.
            var target = existingValue ?? Activator.CreateInstance(objectType);
            serializer.Populate(jObject.CreateReader(), target);
            return target;
        }
    }
}
