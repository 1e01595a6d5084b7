/*
 * Registers model-to-DTO and DTO-to-model AutoMapper maps for STLBReference on the profile that is
 * passed in.
 */
using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    public static class STLBReferenceDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<STLBReference, STLBReferenceDto>()
                .PreserveReferences();

            // Reference tracking here keeps repeated or cyclic references from being mapped twice.
            mapperProfile.CreateMap<STLBReferenceDto, STLBReference>()
                .PreserveReferences();
        }
    }
}
