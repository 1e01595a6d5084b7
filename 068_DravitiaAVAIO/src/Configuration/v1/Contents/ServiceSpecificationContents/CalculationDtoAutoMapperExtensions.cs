/*
 * Registers both AutoMapper directions between Calculation and CalculationDto on the given
 * profile, each with PreserveReferences. Going to the DTO, ProjectCatalogues is skipped and empty
 * reference lists become null. Coming back, the catalogue collections are filled in AfterMap
 * through the Catalogue and CatalogueReference maps, so those maps must be in the same
 * configuration.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using System.Linq;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class CalculationDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<Calculation, CalculationDto>()
                .PreserveReferences()
                .ForMember(dest => dest.ProjectCatalogues, opt => opt.Ignore())
                // The circular reference escaping doesn't seem to resolve all
                // possible scenarios, so we need to manually ensure the lists are empty
                .AfterMap((source, dto, resolutionContext) =>
                {
                    // The condition holds for both null and empty lists, so a list of 0 references
                    // becomes null, while a list of 2 stays as mapped.
                    if (!(dto.CatalogueReferences?.Any() == true))
                    {
                        dto.CatalogueReferences = null;
                    }
                });
            mapperProfile.CreateMap<CalculationDto, Calculation>()
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    // Setter-less properties were skipped above, so items are added one by one,
                    // and dest.ProjectCatalogues and dest.CatalogueReferences must already be
                    // non-null.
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

                    // References get no duplicate check, so each DTO entry adds one item.
                    if (dto.CatalogueReferences?.Any() == true)
                    {
                        foreach (var dtoCatalogue in dto.CatalogueReferences)
                        {
                            dest.CatalogueReferences.Add(resolutionContext.Mapper.Map<CatalogueReference>(dtoCatalogue));
                        }
                    }
                })
                .PreserveReferences();
        }
    }
}
