/*
 * Registers two-way AutoMapper maps between AddendumStatus and AddendumStatusDto on the given
 * profile, relying on AutoMapper's default member matching in both directions.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class AddendumStatusDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Mappings
            mapperProfile.CreateMap<AddendumStatus, AddendumStatusDto>();
            mapperProfile.CreateMap<AddendumStatusDto, AddendumStatus>();
        }
    }
}
