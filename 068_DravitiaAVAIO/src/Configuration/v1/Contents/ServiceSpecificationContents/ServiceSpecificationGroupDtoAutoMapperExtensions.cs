/*
 * Registers both directions of the service specification group mapping on the AutoMapper profile,
 * with PreserveReferences on each map. In the dto-to-model direction, Elements are left out of
 * member mapping and are mapped one by one after the rest of the group.
 */
using System.Linq;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.IO.Configuration.v1.Contents.ServiceSpecificationContents
{
    public static class ServiceSpecificationGroupDtoAutoMapperExtensions
    {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile)
        {
            mapperProfile.CreateMap<ServiceSpecificationGroup, ServiceSpecificationGroupDto>()
                .PreserveReferences();

            // Like the service specification: child item number schemas are removed before the
            // children are added and restored afterwards.
            mapperProfile.CreateMap<ServiceSpecificationGroupDto, ServiceSpecificationGroup>()
                .BeforeMap((dto, _) =>
                {
                    // Only takes the schemas when none are stored yet, so an operation already set
                    // on this dto is kept.
                    if (dto.ItemNumberSchemaMappingOperation == null)
                    {
                        dto.ItemNumberSchemaMappingOperation = dto.RemoveItemNumberSchemasInChildrenAndGetOriginalValues();
                    }
                })
                .ForMember(g => g.Elements, opt => opt.Ignore())
                .AfterMap((dto, dest, resolutionContext) =>
                {
                    // Null entries are skipped, and a null Elements list adds no children.
                    foreach (var dtoElement in dto.Elements?.Where(e => e != null) ?? Enumerable.Empty<Dto.v1.Interfaces.IElementDto>())
                    {
                        // Mapping to IElement lets the mapper choose the map for each element's
                        // runtime type.
                        dest.Elements.Add(resolutionContext.Mapper.Map<IElement>(dtoElement));
                    }

                    dto.RestoreOriginalItemNumberSchemasIfRequired();
                })
                .PreserveReferences();
        }
    }
}
