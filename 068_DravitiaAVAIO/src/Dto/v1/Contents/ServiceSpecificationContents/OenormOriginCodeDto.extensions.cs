/*
 * Converts between the model's OenormOriginCode and OenormOriginCodeDto, the type of the
 * OriginCode member on the OENORM property DTOs, by delegating each direction to the shared
 * AvaIoMapperFactory.Mapper instance.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class OenormOriginCodeDtoExtensions
    {
        public static OenormOriginCodeDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.OenormOriginCode source)
        {
            return AvaIoMapperFactory.Mapper.Map<OenormOriginCodeDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.OenormOriginCode ConvertFromDto(this OenormOriginCodeDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.OenormOriginCode>(source);
        }
    }
}
