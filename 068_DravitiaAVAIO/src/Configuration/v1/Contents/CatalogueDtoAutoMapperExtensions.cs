/*
 * Adds two-way Catalogue/CatalogueDto maps to the shared profile, with PreserveReferences so
 * repeated or cyclic references to one source object map to a single destination object.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class CatalogueDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Mappings
            mapperProfile.CreateMap<Catalogue, CatalogueDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<CatalogueDto, Catalogue>()
                .PreserveReferences();
        }
    }
}
