/*
 * Maps ItemNumber both ways; before mapping a DTO to the domain type it records the DTO's schema
 * in ItemNumberSchemaBeforeMapping on the source DTO, which the project map's AfterMap reads
 * later.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class ItemNumberDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<ItemNumber, ItemNumberDto>()
                .PreserveReferences();
            mapperProfile.CreateMap<ItemNumberDto, ItemNumber>()
                .BeforeMap((dto, destination) => {
                    // We need to store the original schema for later
                    if (dto.ItemNumberSchema != null) {
                        // Skipped when the schema is null, so a value saved earlier by the schema
                        // removal walk survives.
                        dto.ItemNumberSchemaBeforeMapping = dto.ItemNumberSchema;
                    }
                })
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .PreserveReferences();
        }
    }
}
