/*
 * Translates the tier type value between its domain and DTO forms in either direction. The mapper
 * from AvaIoMapperFactory does all the work, so supporting a new value on either side means
 * changing that mapper, not these methods.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ItemNumberSchemaTierTypeDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaTierTypeDto ConvertToDto(this global::Dravitia.AVA.Contents.ItemNumberSchemaTierType source)
        {
            return AvaIoMapperFactory.Mapper.Map<ItemNumberSchemaTierTypeDto>(source);
        }

        public static global::Dravitia.AVA.Contents.ItemNumberSchemaTierType ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaTierTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ItemNumberSchemaTierType>(source);
        }

    }
}
