/*
 * Registers two-way PartyInformation maps on the shared profile; PreserveReferences makes one
 * party object referenced from several places in a mapping call map to one destination object.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class PartyInformationDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Mappings
            mapperProfile.CreateMap<PartyInformation, PartyInformationDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<PartyInformationDto, PartyInformation>()
                .PreserveReferences();
        }
    }
}
