/*
 * Measures the item numbers of the single service specification, then builds the schema and
 * attaches it, in two passes over the same numbered elements. The first pass splits each number at
 * '.' and keeps the widest identifier per group depth and the widest last part of any position;
 * the second pass attaches the finished schema. For a group "01.2" and a position "01.02.0010",
 * the group lengths become [2, 2] and the position length 4.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Utilities
{
    public static class ItemNumberSchemaConstructor
    {
        /// <summary>
        /// Builds a schema from the item numbers of the project's only service specification when
        /// the project has none: one group tier per group level, then the position tier, each as
        /// long as its longest identifier. Item numbers are then attached to the schema.
        /// </summary>
        public static void ConstructItemNumberSchemaIfNonePresent(this Project project, bool skipNonExistingLevelsInPositionItemNumbers = false)
        {
            // An existing schema is kept, and no item number is touched.
            if (project.ProjectInformation.ItemNumberSchema != null)
            {
                return;
            }
            // Single throws when the project has no service specification or more than one.
            var serviceSpecification = project.ServiceSpecifications.Single();
            var lengths = new List<int>();
            // Lengths start at 1, so a specification without positions still gets a position tier
            // of length 1.
            var positionLength = 1;
            foreach (var element in serviceSpecification.RecursiveElements().OfType<INumberedElement>())
            {
                var identifiers = element.ItemNumber.StringRepresentation.Split('.');
                if (element is Position)
                {
                    positionLength = System.Math.Max(positionLength, identifiers.Last().Length);
                    // Only the identifiers before the last one count as group levels.
                    identifiers = identifiers.Take(identifiers.Length - 1).ToArray();
                }
                for (var i = 0; i < identifiers.Length; i++)
                {
                    if (lengths.Count <= i)
                    {
                        lengths.Add(1);
                    }
                    lengths[i] = System.Math.Max(lengths[i], identifiers[i].Length);
                }
            }
            var schema = new ItemNumberSchema { SkipNonExistingLevelsInPositionItemNumbers = skipNonExistingLevelsInPositionItemNumbers };
            foreach (var length in lengths)
            {
                schema.Tiers.Add(new ItemNumberSchemaTier(length, ItemNumberType.Numeric, ItemNumberSchemaTierType.Group));
            }
            schema.Tiers.Add(new ItemNumberSchemaTier(positionLength, ItemNumberType.Numeric, ItemNumberSchemaTierType.Position));
            project.ProjectInformation.ItemNumberSchema = schema;
            // This runs after all tiers are added, so every element gets the same, complete schema
            // object.
            foreach (var element in serviceSpecification.RecursiveElements().OfType<INumberedElement>())
            {
                element.ItemNumber.ItemNumberSchema = schema;
            }
        }
    }
}
