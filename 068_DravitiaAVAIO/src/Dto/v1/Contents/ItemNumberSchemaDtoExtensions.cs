/*
 * Two-way conversion of item number schemas between domain and DTO. Each direction is a single
 * call to the mapper held by AvaIoMapperFactory, so both follow the same configuration and hold no
 * rules of their own.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ItemNumberSchemaDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaDto ConvertToDto(this global::Dravitia.AVA.Contents.ItemNumberSchema source)
        {
            return AvaIoMapperFactory.Mapper.Map<ItemNumberSchemaDto>(source);
        }

        public static global::Dravitia.AVA.Contents.ItemNumberSchema ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberSchemaDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ItemNumberSchema>(source);
        }

    }
}
