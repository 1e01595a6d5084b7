/*
 * Converts an Origin value to OriginDto and back through AvaIoMapperFactory.Mapper; the target
 * OriginDto declares only Unknown and Reb.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class OriginDtoExtensions
    {
        public static OriginDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.Origin source)
        {
            return AvaIoMapperFactory.Mapper.Map<OriginDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.Origin ConvertFromDto(this OriginDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.Origin>(source);
        }
    }
}
