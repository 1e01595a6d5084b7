/*
 * Converts calculations between domain and DTO through the shared AvaIoMapperFactory mapper. The
 * nested catalogue lists and references are mapped by that configuration too, so both methods stay
 * single calls.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class CalculationDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.CalculationDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation source)
        {
            return AvaIoMapperFactory.Mapper.Map<CalculationDto>(source);
        }

        /// <summary>
        /// Whether the read-only result fields on the DTO feed into the domain object is decided by
        /// the mapper configuration.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.CalculationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.Calculation>(source);
        }

    }
}
