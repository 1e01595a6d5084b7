/*
 * Converts labour price components between domain and DTO, one call to the shared
 * AvaIoMapperFactory mapper per direction. The nested calculations and catalogues are mapped by
 * that same configuration.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class LabourPriceComponentDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.LabourPriceComponentDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.LabourPriceComponent source)
        {
            return AvaIoMapperFactory.Mapper.Map<LabourPriceComponentDto>(source);
        }

        /// <summary>
        /// Reverse direction. Whether the read-only Price and TotalTime values reach the domain
        /// object depends on the mapper's configuration.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.LabourPriceComponent ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.LabourPriceComponentDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.LabourPriceComponent>(source);
        }

    }
}
