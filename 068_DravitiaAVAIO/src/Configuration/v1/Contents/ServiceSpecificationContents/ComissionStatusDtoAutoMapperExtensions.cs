/*
 * Registers plain convention maps between ComissionStatus and its DTO in both directions, with no
 * reference tracking or custom member rules.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ComissionStatusDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ComissionStatus, ComissionStatusDto>();
            mapperProfile.CreateMap<ComissionStatusDto, ComissionStatus>();
        }
    }
}
