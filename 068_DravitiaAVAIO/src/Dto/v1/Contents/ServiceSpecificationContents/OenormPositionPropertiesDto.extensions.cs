/*
 * Moves OenormPositionProperties between model and DTO form. The DTO side holds the origin code,
 * the free-text and main-position flags and the OENORM short texts; which of these carry over is
 * decided by AvaIoMapperFactory.Mapper, to which both methods delegate without further logic.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class OenormPositionPropertiesDtoExtensions
    {
        public static OenormPositionPropertiesDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.OenormPositionProperties source)
        {
            return AvaIoMapperFactory.Mapper.Map<OenormPositionPropertiesDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.OenormPositionProperties ConvertFromDto(this OenormPositionPropertiesDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.OenormPositionProperties>(source);
        }
    }
}
