/*
 * Converts the model's ServiceType into ServiceTypeDto, the type of PositionDto.ServiceType, and
 * back again, using one call each into the shared AvaIoMapperFactory.Mapper and no logic of its
 * own.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class ServiceTypeDtoExtensions
    {
        public static ServiceTypeDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceType source)
        {
            return AvaIoMapperFactory.Mapper.Map<ServiceTypeDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceType ConvertFromDto(this ServiceTypeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.ServiceType>(source);
        }
    }
}
