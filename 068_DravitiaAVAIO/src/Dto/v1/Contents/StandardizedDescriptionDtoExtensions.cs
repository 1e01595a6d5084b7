/*
 * Converts standardized descriptions between domain and DTO through the shared AvaIoMapperFactory
 * mapper. The nested STLB reference and its keys are mapped by that same configuration, so these
 * methods stay single calls.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class StandardizedDescriptionDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.StandardizedDescriptionDto ConvertToDto(this global::Dravitia.AVA.Contents.StandardizedDescription source)
        {
            return AvaIoMapperFactory.Mapper.Map<StandardizedDescriptionDto>(source);
        }

        public static global::Dravitia.AVA.Contents.StandardizedDescription ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.StandardizedDescriptionDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.StandardizedDescription>(source);
        }

    }
}
