/*
 * Converts gross price components between the domain model and the v1 transfer object in both
 * directions. Neither method has logic of its own: both pass the object to the shared mapper from
 * AvaIoMapperFactory, so one configuration governs both directions.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class GrossPriceComponentDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.GrossPriceComponentDto ConvertToDto(this global::Dravitia.AVA.Contents.GrossPriceComponent source)
        {
            return AvaIoMapperFactory.Mapper.Map<GrossPriceComponentDto>(source);
        }

        public static global::Dravitia.AVA.Contents.GrossPriceComponent ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.GrossPriceComponentDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.GrossPriceComponent>(source);
        }

    }
}
