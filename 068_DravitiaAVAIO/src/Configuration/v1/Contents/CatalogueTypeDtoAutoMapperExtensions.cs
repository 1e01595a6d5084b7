/*
 * Adds plain two-way maps between CatalogueType and CatalogueTypeDto to the profile, using
 * AutoMapper's default name matching.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class CatalogueTypeDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<CatalogueType, CatalogueTypeDto>();
            mapperProfile.CreateMap<CatalogueTypeDto, CatalogueType>();
        }
    }
}
