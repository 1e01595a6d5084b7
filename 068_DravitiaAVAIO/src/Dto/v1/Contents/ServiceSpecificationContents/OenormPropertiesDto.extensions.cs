/*
 * Converts OenormProperties, which on the DTO side is an origin code plus a free-text flag and is
 * used by ServiceSpecificationGroupDto, to and from OenormPropertiesDto; each method is a single
 * call into the shared AvaIoMapperFactory.Mapper.
 */
using AutoMapper;
using Newtonsoft.Json;

namespace Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents
{
    public static class OenormPropertiesDtoExtensions
    {
        public static OenormPropertiesDto ConvertToDto(this Dravitia.AVA.Contents.ServiceSpecificationContents.OenormProperties source)
        {
            return AvaIoMapperFactory.Mapper.Map<OenormPropertiesDto>(source);
        }

        public static Dravitia.AVA.Contents.ServiceSpecificationContents.OenormProperties ConvertFromDto(this OenormPropertiesDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Dravitia.AVA.Contents.ServiceSpecificationContents.OenormProperties>(source);
        }
    }
}
