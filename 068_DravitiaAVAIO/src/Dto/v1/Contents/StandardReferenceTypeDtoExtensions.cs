/*
 * Converts the standard reference type between domain and DTO in either direction. Both methods
 * defer entirely to the shared AvaIoMapperFactory mapper, so the value correspondence is defined
 * by that mapper's configuration alone.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class StandardReferenceTypeDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.StandardReferenceTypeDto ConvertToDto(this global::Dravitia.AVA.Contents.StandardReferenceType source)
        {
            return AvaIoMapperFactory.Mapper.Map<StandardReferenceTypeDto>(source);
        }

        public static global::Dravitia.AVA.Contents.StandardReferenceType ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.StandardReferenceTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.StandardReferenceType>(source);
        }

    }
}
