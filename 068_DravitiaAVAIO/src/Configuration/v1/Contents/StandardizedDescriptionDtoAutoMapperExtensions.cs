/*
 * Registers two-way AutoMapper maps between StandardizedDescription and its DTO on the shared
 * DravitiaAvaIoProfile.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class StandardizedDescriptionDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<StandardizedDescription, StandardizedDescriptionDto>()
                .PreserveReferences();

            // PreserveReferences makes a description that is referenced from several places map to
            // a single model object.
            mapperProfile.CreateMap<StandardizedDescriptionDto, StandardizedDescription>()
                .PreserveReferences();
        }
    }
}
