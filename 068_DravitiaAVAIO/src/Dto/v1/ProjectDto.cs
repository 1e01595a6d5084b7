/*
 * Holds a project's v1 serialized form and converts it to and from Project through the shared
 * mapper. It also flattens the elements of its service specifications for callers such as the size
 * optimizer.
 */
using Dravitia.AVA.Interfaces;
using Dravitia.AVA.IO.Dto.Internal;
using Dravitia.AVA.IO.Dto.v1.Contents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace Dravitia.AVA.IO.Dto.v1
{
    public class ProjectDto
    {
        public Guid Id { get; set; }
        public ProjectInformationDto ProjectInformation { get; set; }
        public List<ServiceSpecificationDto> ServiceSpecifications { get; set; }
        public string GaebXmlId { get; set; }
        /// <summary>
        /// The attribute matches the initializer. Under DefaultValueHandling.Ignore a PriceAccuracy
        /// of 3 is left out of the JSON and restored by the initializer on read, while a value such
        /// as 0 or 4 is written.
        /// </summary>
        [DefaultValue(3)]
        public int PriceAccuracy { get; set; } = 3;
        [DefaultValue(true)]
        public bool ForceStrictTotals { get; set; } = true;
        /// <summary>
        /// This default comes from mapping the default PriceRoundingMode, so creating any
        /// ProjectDto also initializes the shared mapper.
        /// </summary>
        public PriceRoundingModeDto PriceRoundingMode { get; set; } = default(Dravitia.AVA.PriceRoundingMode).ConvertToDto();
    }

    public static class ProjectDtoExtensions
    {
        public static ProjectDto ConvertToDto(this Project source)
        {
            return AvaIoMapperFactory.Mapper.Map<ProjectDto>(source);
        }

        public static Project ConvertFromDto(this ProjectDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<Project>(source);
        }

        /// <summary>
        /// Enumerates all Elements in the project, flattened
        /// </summary>
        public static IEnumerable<IElementDto> RecursiveElements(this ProjectDto source)
        {
            if (source.ServiceSpecifications != null)
            {
                // Null specifications and specifications with null element lists are skipped. Each
                // remaining list is flattened by the RecursiveElements extension, lazily as the
                // caller enumerates.
                foreach (IElementDto element in source.ServiceSpecifications.Where(s => s?.Elements != null).SelectMany(s => s.Elements.RecursiveElements()))
                {
                    yield return element;
                }
            }
        }
    }
}
