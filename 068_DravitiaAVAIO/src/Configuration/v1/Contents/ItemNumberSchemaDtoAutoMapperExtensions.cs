/*
 * Adds two-way ItemNumberSchema maps to the shared profile; PreserveReferences lets item numbers
 * that share one schema object in a mapping call share one mapped schema.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class ItemNumberSchemaDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<ItemNumberSchema, ItemNumberSchemaDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<ItemNumberSchemaDto, ItemNumberSchema>()
                .PreserveReferences();
        }
    }
}
