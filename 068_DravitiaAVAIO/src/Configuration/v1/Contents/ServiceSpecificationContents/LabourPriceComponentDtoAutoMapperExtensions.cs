/*
 * Registers both directions between LabourPriceComponent and its DTO with PreserveReferences. DTO
 * to domain skips setter-less properties, then AfterMap adds ProjectCatalogues, each Id only once,
 * and every Values entry mapped as a Calculation. Both destination collections must already be
 * non-null.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using System.Linq;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class LabourPriceComponentDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<LabourPriceComponent, LabourPriceComponentDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<LabourPriceComponentDto, LabourPriceComponent>()
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .AfterMap((dto, dest, resolutionContext) =>
                {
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
                    // Values get no Id check, so 3 DTO calculations add 3 items, each going
                    // through the Calculation map with its own catalogue handling.
                    if (dto.Values?.Any() == true)
                    {
                        foreach (var calculationDto in dto.Values)
                        {
                            dest.Values.Add(resolutionContext.Mapper.Map<Calculation>(calculationDto));
                        }
                    }
                })
                .PreserveReferences();
        }
    }
}
