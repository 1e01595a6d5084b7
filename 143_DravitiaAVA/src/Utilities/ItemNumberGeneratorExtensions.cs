/*
 * Assigns dotted, one-based item numbers to the numbered elements of a project's single service
 * specification, but only when it has no item number schema and no element has a non-blank item
 * number. Top-level elements are numbered first, and each group passes its own number down as the
 * prefix for its children. An item number schema can be built afterwards if requested.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Utilities
{
    public static class ItemNumberGeneratorExtensions
    {
        public static void CreateItemNumbersIfNotPresent(
            this Project project,
            bool createItemNumberSchema = false,
            bool skipNonExistingLevelsInPositionItemNumbers = true)
        {
            // Single throws unless the project holds exactly one service specification.
            var serviceSpecification = project.ServiceSpecifications.Single();
            // Check if we have any item numbers already, or any item number schema, in which case
            // we don't touch anything
            if (serviceSpecification.ProjectItemNumberSchema != null
                || serviceSpecification.RecursiveElements().OfType<INumberedElement>().Any(e => !string.IsNullOrWhiteSpace(e.ItemNumber.StringRepresentation)))
            {
                return;
            }
            var numberedElements = serviceSpecification.Elements.OfType<INumberedElement>().ToList();
            GenerateItemNumbersForGroupElements(numberedElements, string.Empty);
            if (createItemNumberSchema)
            {
                ItemNumberSchemaConstructor.ConstructItemNumberSchemaIfNonePresent(project, skipNonExistingLevelsInPositionItemNumbers);
            }
        }

        private static void GenerateItemNumbersForGroupElements(List<INumberedElement> numberedElements, string preceedingItemNumber)
        {
            int count = 1;
            foreach (var numberedElement in numberedElements)
            {
                // The count restarts at 1 for each group. An empty prefix with count 1 gives ".1",
                // which is trimmed to "1". Prefix "1" with count 2 gives "1.2".
                var itemNumber = $"{preceedingItemNumber}.{count++}".TrimStart('.');
                numberedElement.ItemNumber.StringRepresentation = itemNumber;
                if (numberedElement is ServiceSpecificationGroup asGroup)
                {
                    // Only children that are INumberedElement are numbered, so other children use
                    // up no count.
                    GenerateItemNumbersForGroupElements(asGroup.Elements.OfType<INumberedElement>().ToList(), itemNumber);
                }
            }
        }
    }
}
