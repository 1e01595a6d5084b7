/*
 * Registers plain convention maps between Origin and its DTO in both directions, with no reference
 * tracking or custom member rules.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class OriginDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<Origin, OriginDto>();
            mapperProfile.CreateMap<OriginDto, Origin>();
        }
    }
}
