using System.Linq;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class QuantityAssignmentDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<QuantityAssignment, QuantityAssignmentDto>()
                .PreserveReferences();

            // Catalogues and references are appended in AfterMap because their collections have no
            // accessible setters.
            mapperProfile.CreateMap<QuantityAssignmentDto, QuantityAssignment>()
                .IgnoreAllPropertiesWithAnInaccessibleSetter()
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    // To not break the above constructor logic, we check here if any of the catalogues already
                    // exists in the ctor logic. Currently, duplicates can occur with text which
                    // is normalized vs non-normalized, and would break the uniqueness invariant on Id
                    if (dto.ProjectCatalogues?.Any() == true)
                    {
                        foreach (var projectCatalogueDto in dto.ProjectCatalogues)
                        {
                            // A catalogue is skipped when one with the same Id is already in the
                            // destination, either from construction or earlier in this loop. This
                            // keeps Ids unique; the first copy wins and later duplicates are
                            // dropped.
                            if (dest.ProjectCatalogues.All(c => c.Id != projectCatalogueDto.Id))
                            {
                                dest.ProjectCatalogues.Add(resolutionContext.Mapper.Map<Catalogue>(projectCatalogueDto));
                            }
                        }
                    }

                    if (dto.CatalogueReferences?.Any() == true)
                    {
                        foreach (var catalogueReferenceDto in dto.CatalogueReferences)
                        {
                            // References are not checked for duplicates, so every entry in the
                            // transfer object is added.
                            dest.CatalogueReferences.Add(resolutionContext.Mapper.Map<CatalogueReference>(catalogueReferenceDto));
                        }
                    }
                })
                .PreserveReferences();
        }
    }
}
