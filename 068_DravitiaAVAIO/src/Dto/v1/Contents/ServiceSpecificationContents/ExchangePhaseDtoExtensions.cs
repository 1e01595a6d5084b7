/*
 * Converts the exchange phase between its domain and DTO forms in either direction. Each method is
 * a single call to the shared AvaIoMapperFactory mapper, so adding a phase means updating that
 * configuration.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ExchangePhaseDtoExtensions
    {
        public static global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ExchangePhaseDto ConvertToDto(this global::Dravitia.AVA.Contents.ServiceSpecificationContents.ExchangePhase source)
        {
            return AvaIoMapperFactory.Mapper.Map<ExchangePhaseDto>(source);
        }

        /// <summary>
        /// Reverse direction, from DTO back to the domain value.
        /// </summary>
        public static global::Dravitia.AVA.Contents.ServiceSpecificationContents.ExchangePhase ConvertFromDto(this global::Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.ExchangePhaseDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<global::Dravitia.AVA.Contents.ServiceSpecificationContents.ExchangePhase>(source);
        }
        
    }
}
