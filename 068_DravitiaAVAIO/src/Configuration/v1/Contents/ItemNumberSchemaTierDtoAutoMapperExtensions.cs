/*
 * Registers two-way ItemNumberSchemaTier maps on the profile, with PreserveReferences so a tier
 * object reached more than once in a mapping call maps to a single destination object.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class ItemNumberSchemaTierDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<ItemNumberSchemaTier, ItemNumberSchemaTierDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<ItemNumberSchemaTierDto, ItemNumberSchemaTier>()
                .PreserveReferences();
        }
    }
}
