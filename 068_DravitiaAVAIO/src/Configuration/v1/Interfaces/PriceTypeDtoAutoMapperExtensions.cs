/*
 * Adds two-way maps between PriceType and PriceTypeDto to the profile, using AutoMapper's default
 * member matching.
 */
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Configuration.v1.Interfaces {
    public static class PriceTypeDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Interface mappings
            mapperProfile.CreateMap<PriceType, PriceTypeDto>();
            mapperProfile.CreateMap<PriceTypeDto, PriceType>();
        }
    }
}
