/*
 * Converts the special award kind between its domain and DTO forms in both directions. Each method
 * is one call to the shared mapper from AvaIoMapperFactory, so new kinds need only a configuration
 * change there.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class SpecialAwardKindDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.SpecialAwardKindDto ConvertToDto(this global::Dravitia.AVA.Contents.SpecialAwardKind source)
        {
            return AvaIoMapperFactory.Mapper.Map<SpecialAwardKindDto>(source);
        }

        public static global::Dravitia.AVA.Contents.SpecialAwardKind ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.SpecialAwardKindDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.SpecialAwardKind>(source);
        }

    }
}
