using System.Linq;
using AutoMapper;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;

namespace Dravitia.AVA.IO.Configuration.v1.Contents {
    /// <summary>
    /// Registers the mappings between ServiceSpecification and its DTO. Import works in three
    /// stages: item numbers are flattened, children are added, and then the numbers are restored.
    /// </summary>
    public static class ServiceSpecificationDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<ServiceSpecification, ServiceSpecificationDto>()
                .PreserveReferences();


            mapperProfile.CreateMap<ServiceSpecificationDto, ServiceSpecification>()
                    .BeforeMap((dto, _, resolutionContext) => {

                        //Item numbers can lead to problems depending on the order of child element adding
                        //e.g. adding an element with item number 1.02.03 and recalculating child elements
                        //could lead to this element being named 03 instead of 1.02.03
                        //This is solved by replacing custom item number schemes with integers
                        if (dto.ItemNumberSchemaMappingOperation == null) {
                            dto.ItemNumberSchemaMappingOperation = dto.RemoveItemNumberSchemasInChildrenAndGetOriginalValues();
                        }

                    })
                    //These actually are readonly properties, but they only serve for viewing the spec
                    //anyway, therefore we can safely ignore them here
                    .ForMember(s => s.ProjectPriceComponents, opt => opt.Ignore())
                    .ForMember(s => s.ProjectCatalogues, opt => opt.Ignore())
                    .ForMember(s => s.ProjectHourlyWage, opt => opt.Ignore())
                    .ForMember(s => s.Elements, opt => opt.Ignore())
                    .ForMember(s => s.TotalPriceGrossByTaxRate, opt => opt.Ignore())
                    .AfterMap((dto, dest, resolutionContext) => {
                        // Adding these manually is fine, this constructs ProjectPriceComponents automatically
                        if (dto.ProjectCatalogues?.Any() ?? false) {
                            foreach (var dtoCatalogue in dto.ProjectCatalogues) {
                                dest.ProjectCatalogues.Add(resolutionContext.Mapper.Map<Catalogue>(dtoCatalogue));
                            }
                        }
                        // A zero tax rate or wage is taken as not set and leaves the model's value
                        // in place.
                        if (dto.PriceInformation == null && dto.ProjectTaxRate != 0M) {
                            // Only do this if the price inforamtion was not provided
                            // Otherwise, both the old and the new serialization contain this info
                            dest.ProjectTaxRate = dto.ProjectTaxRate;
                        }
                        if (dto.PriceInformation == null && dto.ProjectHourlyWage != 0M) {
                            // Assumes dest.PriceInformation is not null at this point.
                            dest.PriceInformation.HourlyWage = dto.ProjectHourlyWage;
                        }

                        // Disable all of these checks when importing elements manually
                        // This checks are only relevant if the project is checked for consistency, otherwise
                        // it's not an issue to leave these elements in there
                        if (dto.Elements?.Any() ?? false) {
                            // These flags are set before any child is added so that each Add skips
                            // price recalculation and duplicate checks.
                            dest.IgnoreChildPriceUpdates = true;
                            dest.IgnoreDuplicateElementIds = true;
                            dest.IgnoreDuplicateItemNumbers = true;
                            // Null entries in the DTO element list are skipped.
                            foreach (var dtoElement in dto.Elements.Where(e => e != null)) {
                                dest.Elements.Add(resolutionContext.Mapper.Map<IElement>(dtoElement));
                            }

                            // Also store this value in the final result
                            dest.IgnoreChildPriceUpdates = false;
                            dest.IgnoreDuplicateElementIds = false;
                            dest.IgnoreDuplicateItemNumbers = false;

                            // Resetting to false and then copying the DTO values means the stored
                            // flags always match the DTO once the import has finished.
                            dest.IgnoreChildPriceUpdates = dto.IgnoreChildPriceUpdates;
                            dest.IgnoreDuplicateElementIds = dto.IgnoreDuplicateElementIds;
                            dest.IgnoreDuplicateItemNumbers = dto.IgnoreDuplicateItemNumbers;
                        }

                        // Restore the item numbers after cross-update special treatment has been executed
                        // This also has to happen on the child elements, that's why it's not an AfterMap option in
                        // the SectionDto mapping, but here in the ServiceSpecification
                        dto.RestoreOriginalItemNumberSchemasIfRequired();
                    }).PreserveReferences();
        }
    }
}
