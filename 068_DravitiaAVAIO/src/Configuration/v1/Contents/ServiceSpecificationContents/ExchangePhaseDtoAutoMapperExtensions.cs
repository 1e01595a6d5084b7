/*
 * Registers plain convention maps between ExchangePhase and its DTO in both directions, without
 * reference tracking or custom member handling.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ExchangePhaseDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ExchangePhase, ExchangePhaseDto>();
            mapperProfile.CreateMap<ExchangePhaseDto, ExchangePhase>();
        }
    }
}
