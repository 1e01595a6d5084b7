/*
 * Maps STLB references between domain and DTO form through the shared AvaIoMapperFactory mapper.
 * The nested key list is converted by that mapper, not here.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public static class STLBReferenceDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.STLBReferenceDto ConvertToDto(this global::Dravitia.AVA.Contents.STLBReference source)
        {
            return AvaIoMapperFactory.Mapper.Map<STLBReferenceDto>(source);
        }

        public static global::Dravitia.AVA.Contents.STLBReference ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.STLBReferenceDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.STLBReference>(source);
        }

    }
}
