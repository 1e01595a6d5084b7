using System.Linq;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents.ServiceSpecificationContents;

namespace Dravitia.AVA.Extensions
{
    /// <summary>
    /// Finds positions and groups by their item number. Item numbers are compared without a trailing separator, so a
    /// group "01." is found as "01".
    /// </summary>
    public static class ElementLookupExtensions
    {
        private static string Normalize(string itemNumber) => (itemNumber ?? string.Empty).Trim().TrimEnd('.');

        /// <summary>
        /// The first position of any service specification of the project with this item number, or null.
        /// </summary>
        public static Position GetPositionByItemNumber(this Project project, string itemNumber)
        {
            return project.ServiceSpecifications
                .SelectMany(s => s.RecursiveElements())
                .OfType<Position>()
                .FirstOrDefault(p => Normalize(p.ItemNumber?.StringRepresentation) == Normalize(itemNumber));
        }

        /// <summary>
        /// The group directly below the container with this item number, or null.
        /// </summary>
        public static ServiceSpecificationGroup GetServiceSpecificationGroupByItemNumber(this ElementContainerBase container, string itemNumber)
        {
            return container.Elements
                .OfType<ServiceSpecificationGroup>()
                .FirstOrDefault(g => Normalize(g.ItemNumber?.StringRepresentation) == Normalize(itemNumber));
        }
    }
}
