/*
 * Serves as the abstract base for the four element DTOs and holds their shared id, GAEB XML id,
 * addendum number and catalogue lists. KnownType names the subtypes for data contract
 * serialization. The JsonConverter attribute routes Newtonsoft.Json through
 * JsonInheritanceConverter, which writes a discriminator and chooses the concrete class on read.
 */
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Dravitia.AVA.IO.Dto.v1.Interfaces
{
    [KnownType(typeof(PositionDto))]
    [KnownType(typeof(ExecutionDescriptionDto))]
    [KnownType(typeof(ServiceSpecificationGroupDto))]
    [KnownType(typeof(NoteTextDto))]
    [JsonConverter(typeof(JsonInheritanceConverter))]
    public abstract class IElementDto
    {
        /// <summary>
        /// Each subtype supplies this value. The inheritance converter reads it as a fallback
        /// discriminator when no ElementTypeDiscriminator property is present.
        /// </summary>
        public abstract string ElementType { get; }

        public Guid Id { get; set; }
        public string GaebXmlId { get; set; }
        public string AddendumNumber { get; set; }
        public List<CatalogueDto> ProjectCatalogues { get; set; }
        public List<CatalogueReferenceDto> CatalogueReferences { get; set; }
    }

    public static class IElementDtoExtensions
    {
        public static IElementDto ConvertToDto(this IElement source)
        {
            return AvaIoMapperFactory.Mapper.Map<IElementDto>(source);
        }

        public static IElement ConvertFromDto(this IElementDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<IElement>(source);
        }
    }
}
