/*
 * Adds two-way AutoMapper maps between BankingInformation and its DTO; PreserveReferences makes a
 * source object met twice in one mapping call yield one shared destination object.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class BankingInformationDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Mappings
            mapperProfile.CreateMap<BankingInformation, BankingInformationDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<BankingInformationDto, BankingInformation>()
                .PreserveReferences();
        }
    }
}
