/*
 * Registers two-way AutoMapper maps for WarrantyDuration with reference tracking, so repeated
 * instances resolve to one mapped object.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class WarrantyDurationDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<WarrantyDuration, WarrantyDurationDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<WarrantyDurationDto, WarrantyDuration>()
                .PreserveReferences();
        }
    }
}
