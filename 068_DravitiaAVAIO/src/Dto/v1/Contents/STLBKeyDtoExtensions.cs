/*
 * Converts STLB keys between domain and DTO in both directions. Both methods are one-line calls to
 * the shared AvaIoMapperFactory mapper and add no checks of their own.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class STLBKeyDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.STLBKeyDto ConvertToDto(this global::Dravitia.AVA.Contents.STLBKey source)
        {
            return AvaIoMapperFactory.Mapper.Map<STLBKeyDto>(source);
        }

        public static global::Dravitia.AVA.Contents.STLBKey ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.STLBKeyDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.STLBKey>(source);
        }

    }
}
