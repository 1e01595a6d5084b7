/*
 * Names, for each DTO type it handles, the dictionary property it reads specially, under both its
 * PascalCase and camelCase JSON names, and claims only those types. CanWrite is false, so writing
 * uses the serializer's default handling.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Newtonsoft.Json.Serialization;

namespace Dravitia.AVA.IO
{
    /// <summary>
    /// For 'empty' arrays or lists within dictionaries, the output is [[]] for the
    /// empty list. This converter produces only [] for that property
    /// </summary>
    public partial class EmptyArrayDictionaryConverter : JsonConverter
    {
        public override bool CanWrite => false;
        public override bool CanRead => true;

        static EmptyArrayDictionaryConverter()
        {
            // Storing both spellings, for example PriceComponentTypes and priceComponentTypes,
            // lets it match input written with or without a camelCase resolver.
            CamelCasePropertyNamesContractResolver contractResolver = new CamelCasePropertyNamesContractResolver();
            _dictionaryPropertiesByType = new Dictionary<Type, string[]>
            {
                { typeof(ProjectInformationDto), new[] { nameof(ProjectInformationDto.PriceComponentTypes), contractResolver.GetResolvedPropertyName(nameof(ProjectInformationDto.PriceComponentTypes)) } }
            };
        }

        private static readonly IReadOnlyDictionary<Type, string[]> _dictionaryPropertiesByType;

        /// <summary>
        /// Only exact types match, so a class derived from ProjectInformationDto is not claimed.
        /// </summary>
        public override bool CanConvert(Type objectType) => _dictionaryPropertiesByType.Any(k => k.Key == objectType);

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer) => throw new NotSupportedException();
    }
}
