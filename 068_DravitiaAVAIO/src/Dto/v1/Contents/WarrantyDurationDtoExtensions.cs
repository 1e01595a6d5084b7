/*
 * Converts warranty durations between domain and DTO, one call to the shared AvaIoMapperFactory
 * mapper per direction. Count and unit are carried over by that mapper's configuration rather than
 * by these methods.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class WarrantyDurationDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.WarrantyDurationDto ConvertToDto(this global::Dravitia.AVA.Contents.WarrantyDuration source)
        {
            return AvaIoMapperFactory.Mapper.Map<WarrantyDurationDto>(source);
        }

        public static global::Dravitia.AVA.Contents.WarrantyDuration ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.WarrantyDurationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.WarrantyDuration>(source);
        }

    }
}
