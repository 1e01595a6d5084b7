/*
 * Adds both directions of the STLBKey and STLBKeyDto mapping to the shared profile, using
 * AutoMapper's member-name conventions.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class STLBKeyDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // PreserveReferences maps a shared key instance once and reuses that result.
            mapperProfile.CreateMap<STLBKey, STLBKeyDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<STLBKeyDto, STLBKey>()
                .PreserveReferences();
        }
    }
}
