/*
 * Converts a model Position into PositionDto and back via the shared AvaIoMapperFactory.Mapper;
 * nested members such as price components and sub-descriptions follow the maps that mapper holds
 * for their types.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class PositionDtoExtensions
    {
        public static PositionDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.Position source)
        {
            return AvaIoMapperFactory.Mapper.Map<PositionDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.Position ConvertFromDto(this PositionDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.Position>(source);
        }
    }
}
