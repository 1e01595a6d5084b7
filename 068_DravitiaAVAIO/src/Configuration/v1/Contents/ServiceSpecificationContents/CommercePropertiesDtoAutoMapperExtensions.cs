/*
 * Maps CommerceProperties to its DTO and back by convention; ReverseMap returns the DTO-to-domain
 * expression, so PreserveReferences applies to that direction only.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class CommercePropertiesDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<CommerceProperties, CommercePropertiesDto>()
                .ReverseMap()
                .PreserveReferences();
        }
    }
}
