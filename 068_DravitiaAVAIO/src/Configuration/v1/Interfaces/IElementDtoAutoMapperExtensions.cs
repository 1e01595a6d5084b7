/*
 * Registers polymorphic maps between the IElement interface and IElementDto: when an element is
 * mapped through the interface map, AutoMapper picks the included map that matches its runtime
 * type, one of the four listed element kinds, so collections typed by the interface keep their
 * concrete types.
 */
using AutoMapper;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Configuration.v1.Interfaces {
    public static class IElementDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // Interface mappings
            mapperProfile.CreateMap<IElement, IElementDto>()
                .PreserveReferences()
                .Include<NoteText, NoteTextDto>()
                .Include<ExecutionDescription, ExecutionDescriptionDto>()
                .Include<Position, PositionDto>()
                .Include<ServiceSpecificationGroup, ServiceSpecificationGroupDto>();
            // The reverse direction lists the same four kinds, so a new element kind needs an
            // Include added to both maps.
            mapperProfile.CreateMap<IElementDto, IElement>()
                .PreserveReferences()
                .Include<NoteTextDto, NoteText>()
                .Include<ExecutionDescriptionDto, ExecutionDescription>()
                .Include<PositionDto, Position>()
                .Include<ServiceSpecificationGroupDto, ServiceSpecificationGroup>();
        }
    }
}
