/*
 * Writes each element DTO with an added discriminator that names its concrete class. On read it
 * picks NoteTextDto, PositionDto, ExecutionDescriptionDto or ServiceSpecificationGroupDto from
 * that discriminator and then populates it. Writing serializes the object through the same
 * serializer, so a per-thread flag makes the next CanWrite check decline once. This lets the
 * default contract write that object without re-entering this converter.
 */
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json.Serialization;
using System;

namespace Dravitia.AVA.IO
{
    /// <summary>
    /// Serializes derived element types together with a type discriminator property
    /// </summary>
    public class JsonInheritanceConverter : JsonConverter
    {
        public const string DISCRIMINATOR_NAME = "ElementTypeDiscriminator";

        /// <summary>
        /// ThreadStatic keeps the re-entry flag separate for serializations running on different
        /// threads.
        /// </summary>
        [ThreadStatic]
        private static bool _isWriting;

        public virtual string DiscriminatorName => DISCRIMINATOR_NAME;

        public override bool CanWrite
        {
            get
            {
                // Only the first check after WriteJson sets the flag declines and resets it, so
                // nested elements inside the object still get their own discriminator.
                if (_isWriting)
                {
                    _isWriting = false;
                    return false;
                }
                return true;
            }
        }

        public override bool CanRead => true;

        public virtual string GetDiscriminatorValue(Type type)
        {
            return type.Name;
        }

        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(IElementDto);
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            try
            {
                _isWriting = true;
                var discriminatorName = DiscriminatorName;
                // With a camelCase resolver the property is written as elementTypeDiscriminator,
                // which ReadJson also accepts.
                if (serializer.ContractResolver is CamelCasePropertyNamesContractResolver contractResolver)
                {
                    discriminatorName = contractResolver.NamingStrategy.GetPropertyName(DiscriminatorName, false);
                }
                var jObject = JObject.FromObject(value, serializer);
                // The value is the runtime class name, for example PositionDto for a position.
                jObject[discriminatorName] = JToken.FromObject(GetDiscriminatorValue(value.GetType()));
                writer.WriteToken(jObject.CreateReader());
            }
            finally
            {
                // The flag is also reset here, so an exception during serialization cannot leave
                // it set for this thread's next write.
                _isWriting = false;
            }
        }

        public override object ReadJson(
            JsonReader reader,
            Type objectType,
            object existingValue,
            JsonSerializer serializer
            )
        {
            // JObject lookups are case-sensitive, so four spellings are tried in order:
            // ElementTypeDiscriminator, elementTypeDiscriminator, ElementType, then elementType.
            // The first one present wins.
            JObject jsonObject = JObject.Load(reader);
            // Allow easy backwards compatibility by not requiring the discriminator name
            // and the type names to match
            var discriminatorString =
                jsonObject[DISCRIMINATOR_NAME]?.Value<string>() ??
                jsonObject["elementTypeDiscriminator"]?.Value<string>() ??
                jsonObject[nameof(IElementDto.ElementType)]?.Value<string>() ??
                jsonObject["elementType"]?.Value<string>();

            IElementDto element;
            // Both short names and class names are accepted, for example Position or PositionDto.
            // A missing or unknown value throws InvalidJsonDiscriminatorException.
            switch (discriminatorString)
            {
                case "NoteText":
                case nameof(NoteTextDto):
                    element = new NoteTextDto();
                    break;
                case "Position":
                case nameof(PositionDto):
                    element = new PositionDto();
                    break;
                case "ExecutionDescription":
                case nameof(ExecutionDescriptionDto):
                    element = new ExecutionDescriptionDto();
                    break;
                case "ServiceSpecificationGroup":
                case nameof(ServiceSpecificationGroupDto):
                    element = new ServiceSpecificationGroupDto();
                    break;
                default:
                    throw new InvalidJsonDiscriminatorException(discriminatorString);
            }

            // Populate fills the new instance from the buffered object without calling this
            // converter for it, so reading does not recurse.
            serializer.Populate(jsonObject.CreateReader(), element);
            return element;
        }
    }
}
