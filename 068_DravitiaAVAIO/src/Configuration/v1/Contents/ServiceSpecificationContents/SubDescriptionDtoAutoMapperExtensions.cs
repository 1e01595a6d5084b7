/*
 * Registers default-convention maps between SubDescription and SubDescriptionDto in both
 * directions, so members are matched by name and nothing is configured by hand.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class SubDescriptionDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<SubDescription, SubDescriptionDto>();
            mapperProfile.CreateMap<SubDescriptionDto, SubDescription>();
        }
    }
}
