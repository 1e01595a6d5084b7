/*
 * Converts the commission status between domain and DTO, one call to the shared AvaIoMapperFactory
 * mapper per direction. Adding a status on either side means updating that mapper's configuration,
 * since these methods contain no mapping rules.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ComissionStatusDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ComissionStatusDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.ComissionStatus source)
        {
            return AvaIoMapperFactory.Mapper.Map<ComissionStatusDto>(source);
        }

        /// <summary>
        /// Reverse of ConvertToDto, using the same shared mapper.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.ComissionStatus ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ComissionStatusDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.ComissionStatus>(source);
        }

    }
}
