/*
 * Registers both AutoMapper maps between StandardReferenceType and its DTO by name convention,
 * without reference tracking.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class StandardReferenceTypeDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<StandardReferenceType, StandardReferenceTypeDto>();
            mapperProfile.CreateMap<StandardReferenceTypeDto, StandardReferenceType>();
        }
    }
}
