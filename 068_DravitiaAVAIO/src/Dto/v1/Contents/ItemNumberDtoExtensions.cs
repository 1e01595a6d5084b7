/*
 * Maps item numbers between domain and DTO form through the shared AvaIoMapperFactory mapper.
 * Neither method adds logic, so any change in how fields such as the schema carry over belongs in
 * that mapper's configuration.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class ItemNumberDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberDto ConvertToDto(this global::Dravitia.AVA.Contents.ItemNumber source)
        {
            return AvaIoMapperFactory.Mapper.Map<ItemNumberDto>(source);
        }

        public static global::Dravitia.AVA.Contents.ItemNumber ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ItemNumberDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ItemNumber>(source);
        }

    }
}
