/*
 * Maps PriceComponent to PriceComponentDto and back. Both are one-line delegations to the shared
 * AvaIoMapperFactory.Mapper, so how the Values and ProjectCatalogues lists convert depends on that
 * mapper's maps for their element types.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class PriceComponentDtoExtensions
    {
        public static PriceComponentDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.PriceComponent source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceComponentDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.PriceComponent ConvertFromDto(this PriceComponentDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.PriceComponent>(source);
        }
    }
}
