/*
 * Maps price component types in both directions between domain and DTO. Each method is a single
 * call to the shared AvaIoMapperFactory mapper, so adding a value on either side means changing
 * that mapper's configuration.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class PriceComponentTypeDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.PriceComponentTypeDto ConvertToDto(this global::Dravitia.AVA.Contents.PriceComponentType source)
        {
            return AvaIoMapperFactory.Mapper.Map<PriceComponentTypeDto>(source);
        }

        public static global::Dravitia.AVA.Contents.PriceComponentType ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.PriceComponentTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.PriceComponentType>(source);
        }

    }
}
