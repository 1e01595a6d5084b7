/*
 * Converts the item number type between domain and DTO in both directions. Each method is one call
 * to the shared mapper from AvaIoMapperFactory, so their behaviour is defined entirely by its
 * configuration.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ItemNumberTypeDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberTypeDto ConvertToDto(this global::Dravitia.AVA.Contents.ItemNumberType source)
        {
            return AvaIoMapperFactory.Mapper.Map<ItemNumberTypeDto>(source);
        }

        public static global::Dravitia.AVA.Contents.ItemNumberType ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ItemNumberType>(source);
        }

    }
}
