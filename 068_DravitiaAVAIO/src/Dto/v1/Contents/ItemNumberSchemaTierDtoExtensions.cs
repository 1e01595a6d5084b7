/*
 * Converts a single schema tier to and from its DTO by handing it to the shared AvaIoMapperFactory
 * mapper. The type argument on each call alone selects which configured map is applied.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ItemNumberSchemaTierDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaTierDto ConvertToDto(this global::Dravitia.AVA.Contents.ItemNumberSchemaTier source)
        {
            return AvaIoMapperFactory.Mapper.Map<ItemNumberSchemaTierDto>(source);
        }

        /// <summary>
        /// The fully qualified domain type picks the reverse map, from the DTO back to the domain
        /// tier.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ItemNumberSchemaTier ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaTierDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ItemNumberSchemaTier>(source);
        }

    }
}
