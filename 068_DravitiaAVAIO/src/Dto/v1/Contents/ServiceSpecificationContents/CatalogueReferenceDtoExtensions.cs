/*
 * Converts catalogue references in both directions between domain and DTO. Each method hands its
 * object to the mapper from AvaIoMapperFactory, which also handles the nested catalogue list and
 * the read-only Catalogue property.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class CatalogueReferenceDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.CatalogueReferenceDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.CatalogueReference source)
        {
            return AvaIoMapperFactory.Mapper.Map<CatalogueReferenceDto>(source);
        }

        /// <summary>
        /// Reverse direction. The result reflects only what the configured reverse map copies from
        /// the DTO.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.CatalogueReference ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.CatalogueReferenceDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.CatalogueReference>(source);
        }

    }
}
