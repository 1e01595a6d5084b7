/*
 * Registers two-way GrossPriceComponent maps on the profile; PreserveReferences keeps a component
 * reached from several places in one mapping call mapping to one shared destination object.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class GrossPriceComponentDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<GrossPriceComponent, GrossPriceComponentDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<GrossPriceComponentDto, GrossPriceComponent>()
                .PreserveReferences();
        }
    }
}
