/*
 * Converts the addition type between its domain and DTO forms in either direction. The work is
 * done by the mapper from AvaIoMapperFactory, so these extension methods only fix the source and
 * target types.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class AdditionTypeDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.AdditionTypeDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.AdditionType source)
        {
            return AvaIoMapperFactory.Mapper.Map<AdditionTypeDto>(source);
        }

        /// <summary>
        /// Reverse of ConvertToDto. Its result depends on the same mapper configuration.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.AdditionType ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.AdditionTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.AdditionType>(source);
        }

    }
}
