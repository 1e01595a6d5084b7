/*
 * Converts commerce properties between domain and DTO using the shared AvaIoMapperFactory mapper.
 * All five string fields are carried over by that mapper's configuration, so renaming a field on
 * either side needs a matching change there.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class CommercePropertiesDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.CommercePropertiesDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.CommerceProperties source)
        {
            return AvaIoMapperFactory.Mapper.Map<CommercePropertiesDto>(source);
        }

        /// <summary>
        /// Reverse of ConvertToDto, built by the same mapper.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.CommerceProperties ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.CommercePropertiesDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.CommerceProperties>(source);
        }

    }
}
