/*
 * Registers plain maps from ServiceType to ServiceTypeDto and back on the given profile, with no
 * member configuration and no reference preservation.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ServiceTypeDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ServiceType, ServiceTypeDto>();
            mapperProfile.CreateMap<ServiceTypeDto, ServiceType>();
        }
    }
}
