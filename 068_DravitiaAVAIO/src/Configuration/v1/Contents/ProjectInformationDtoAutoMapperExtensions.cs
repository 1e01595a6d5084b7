using AutoMapper;
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    /// <summary>
    /// Registers the mappings between ProjectInformation and its DTO in both directions on the
    /// given profile.
    /// </summary>
    public static class ProjectInformationDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            // PreserveReferences keeps shared instances shared in the output graph and stops
            // cycles from recursing without end.
            mapperProfile.CreateMap<ProjectInformation, ProjectInformationDto>()
                .PreserveReferences();

            mapperProfile.CreateMap<ProjectInformationDto, ProjectInformation>()

                // We need to map this value later so ServiceSpecification can copy over the values
                // Otherwise, the IO-DTO-to-model-version would set this to what's available in the model being mapped TO,
                // which are the defaults, and never use the DTO ones for this property
                .ForMember(dest => dest.PriceComponents, opt => opt.SetMappingOrder(1))

                // Same for the price component types
                .ForMember(dest => dest.PriceComponentTypes, opt => opt.SetMappingOrder(1))

                // This ensures that every PriceComponentType is created directly instead of just copying over the value
                // on construction
                // It will trigger the appropriate creation steps (adding it to the ServiceSpecification's collection)
                .ForMember(dest => dest.PriceComponentTypes, opt => opt.MapFrom((src, dest, _, resolutionContext) => {
                    // A null PriceComponentTypes in the DTO leaves the destination dictionary as
                    // it is, with no entries added.
                    if (src.PriceComponentTypes != null) {
                        foreach (var element in src.PriceComponentTypes) {
                            // Each value is mapped on its own so the model runs its creation steps
                            // for that entry, rather than receiving a copied reference.
                            var newElement = resolutionContext.Mapper.Map<PriceComponentType>(element.Value);
                            // Dictionary.Add throws on a key that is already present, so a
                            // destination already holding one of the DTO's keys makes this mapping
                            // fail.
                            dest.PriceComponentTypes.Add(element.Key, newElement);
                        }
                    }
                    return dest.PriceComponentTypes;
                }))
                .PreserveReferences();
        }
    }
}
