/*
 * Registers plain two-way AutoMapper maps between PriceComponent and PriceComponentDto that rely
 * only on convention member matching. PreserveReferences makes a component reached twice in one
 * graph map to one shared instance.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class PriceComponentDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<PriceComponent, PriceComponentDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<PriceComponentDto, PriceComponent>()
                .PreserveReferences();
        }
    }
}
