/*
 * Adds plain two-way maps between ItemNumberType and ItemNumberTypeDto to the profile, with
 * AutoMapper matching members by name.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class ItemNumberTypeDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Mappings
            mapperProfile.CreateMap<ItemNumberType, ItemNumberTypeDto>();
            mapperProfile.CreateMap<ItemNumberTypeDto, ItemNumberType>();
        }
    }
}
