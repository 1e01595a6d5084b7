/*
 * Registers plain two-way AutoMapper maps for AdditionType on the profile, relying on member-name
 * conventions alone.
 */
using AutoMapper;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents {
    public static class AdditionTypeDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // No PreserveReferences is set, so mapped instances are not tracked for reuse during a
            // mapping.
            mapperProfile.CreateMap<AdditionType, AdditionTypeDto>();
            mapperProfile.CreateMap<AdditionTypeDto, AdditionType>();
        }
    }
}
