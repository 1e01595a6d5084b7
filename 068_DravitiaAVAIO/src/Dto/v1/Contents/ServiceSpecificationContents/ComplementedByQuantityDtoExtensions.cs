/*
 * Converts complemented-by-quantity entries between domain and DTO in both directions through the
 * mapper from AvaIoMapperFactory. The nullable position id and the decimal quantity are carried
 * across by that mapper, so these methods hold no logic.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ComplementedByQuantityDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ComplementedByQuantityDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.ComplementedByQuantity source)
        {
            return AvaIoMapperFactory.Mapper.Map<ComplementedByQuantityDto>(source);
        }

        /// <summary>
        /// Reverse of ConvertToDto. A null ComplementingPositionId is handed to the mapper as it
        /// stands.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.ComplementedByQuantity ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ComplementedByQuantityDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.ComplementedByQuantity>(source);
        }

    }
}
