/*
 * Registers both directions between CatalogueReference and its DTO, each with PreserveReferences.
 * DTO to domain skips setter-less properties, then appends each DTO project catalogue mapped
 * through the Catalogue map.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using System.Linq;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class CatalogueReferenceDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<CatalogueReference, CatalogueReferenceDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<CatalogueReferenceDto, CatalogueReference>()
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    // A null or empty DTO list adds nothing, and any catalogues dest already holds
                    // stay in place.
                    if (dto.ProjectCatalogues?.Any() == true)
                    {
                        foreach (var dtoCatalogue in dto.ProjectCatalogues)
                        {
                            // Don't add identical entries - this will cause issues
                            // when revisions increase!
                            if (dest.ProjectCatalogues.All(c => c.Id != dtoCatalogue.Id))
                            {
                                dest.ProjectCatalogues.Add(resolutionContext.Mapper.Map<Catalogue>(dtoCatalogue));
                            }
                        }
                    }
                })
                .PreserveReferences();
        }
    }
}
