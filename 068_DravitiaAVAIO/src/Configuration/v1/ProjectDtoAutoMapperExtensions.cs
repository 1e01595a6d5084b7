/*
 * Maps Project both ways and, after a DTO is mapped to a domain Project, revisits positions whose
 * original item number schema skipped non-existing levels while the project's schema does not. It
 * reads ItemNumberSchemaBeforeMapping, filled by the ItemNumber map and the schema removal walk,
 * and clears it for each position it handles.
 */
using AutoMapper;
using Dravitia.AVA.IO.Dto.v1;
using Dravitia.AVA.IO.Dto.v1.Contents;
using System.Linq;

namespace Dravitia.AVA.IO.Configuration.v1 {
    public static class ProjectDtoAutoMapperExtensions {
        public static void InitializeMapping(DravitiaAvaIoProfile mapperProfile) {
            mapperProfile.CreateMap<Project, ProjectDto>()
                .PreserveReferences();

            // AfterMap runs once the whole graph is mapped, so every domain position exists when
            // the recalculation walks them.
            mapperProfile.CreateMap<ProjectDto, Project>()
                .AfterMap((dto, destination) => {
                    // This command ensures that the position item numbers are re-calculated properly
                    EnsureRequiredRecalculationsForItemNumbersAfterSkippedLevelSupportSchemaChangeWereMade(dto, destination);
                })
                .PreserveReferences();
        }

        /// <summary>
        /// Acts only when the project schema exists with SkipNonExistingLevelsInPositionItemNumbers
        /// false and service specifications are present. Example: project flag false and a
        /// position's original schema flag true, so the matching domain item number gets
        /// SetIdentifiersFromString(true); with the project flag true, nothing is touched.
        /// </summary>
        private static void EnsureRequiredRecalculationsForItemNumbersAfterSkippedLevelSupportSchemaChangeWereMade(ProjectDto projectDto, Project project) {
            if (projectDto.ProjectInformation?.ItemNumberSchema != null
                && !projectDto.ProjectInformation.ItemNumberSchema.SkipNonExistingLevelsInPositionItemNumbers
                && projectDto.ServiceSpecifications != null) {
                for (int i = 0; i < projectDto.ServiceSpecifications.Count; i++) {
                    var positions = projectDto.ServiceSpecifications[i].RecursiveElements().OfType<Dravitia.AVA.IO.Dto.v1.Contents.ServiceSpecificationContents.PositionDto>().ToList();
                    // Positions are paired by index, so both trees must yield the same positions
                    // in the same order from RecursiveElements, and the domain project needs a
                    // specification at every index of the DTO's list.
                    var targetPositions = project.ServiceSpecifications[i].RecursiveElements().OfType<Dravitia.AVA.Contents.ServiceSpecificationContents.Position>().ToList();
                    for (int j = 0; j < positions.Count; j++) {
                        var itemNumberSchemaLevel = positions[j].ItemNumber?.ItemNumberSchemaBeforeMapping;
                        if (itemNumberSchemaLevel?.SkipNonExistingLevelsInPositionItemNumbers == true) {
                            targetPositions[j].ItemNumber.SetIdentifiersFromString(true);
                            // Clear flag so no re-calculation happens
                            positions[j].ItemNumber.ItemNumberSchemaBeforeMapping = null;
                        }
                    }
                }
            }
        }
    }
}
