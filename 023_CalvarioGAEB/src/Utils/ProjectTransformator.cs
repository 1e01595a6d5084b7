/*
 * Changes a working copy of a project through chained calls that each return the transformator.
 * SetProject must be called first, because every other method dereferences the stored project. The
 * changes can set the project description and the bidder name and zip code, clear prices and
 * quantities, and add quantity takeoff calculations. Positions and the group chain above them are
 * created when they are missing. GetTransformedProject returns the changed project.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Calvario.GAEB.DataClasses;
using Dravitia.AVA;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Extensions;

namespace Calvario.GAEB.Utils
{
    internal class ProjectTransformator : IProjectTransformator
    {
        private Project _project;

        public ProjectTransformator ClearPricesAndQuantities()
        {
            // Every service specification is cleared, not only the first one.
            foreach (var serviceSpecification in _project.ServiceSpecifications)
            {
                serviceSpecification.ClearPricesAndQuantities();
            }
            return this;
        }

        /// <summary>
        /// Looks the position up by item number. If there is none, a new position is appended under
        /// its groups, or directly under the first service specification when no group level
        /// applies. First throws if the project has no service specification.
        /// </summary>
        private Position GetOrInsertPos(string posItemNumber)
        {
            var pos = _project.GetPositionByItemNumber(posItemNumber);
            if (pos == default)
            {
                var groups = GetOrInsertGroupsForPos(posItemNumber) ?? _project.ServiceSpecifications.First() as ElementContainerBase;
                pos = new Position();
                pos.ItemNumber.StringRepresentation = posItemNumber;
                groups.Elements.Add(pos);
            }
            return pos;
        }

        /// <summary>
        /// Builds or finds the group chain for an item number, one level per dot-separated prefix
        /// except the last part. The depth is capped by the number of schema tiers before the first
        /// Index or Position tier. For example, "01.02.0030" has three parts, so two levels are
        /// used. With a schema that has only one group tier, the depth drops to one and only "01"
        /// is used. An item number without a dot uses zero levels and returns null.
        /// </summary>
        private ServiceSpecificationGroup GetOrInsertGroupsForPos(string posItemNumber)
        {
            // Not all position item numbers contain "Positions" elements in their ItemNumber,
            // which is where we then have to stop by range constraints
            var itemNumberSchema = _project.ProjectInformation.ItemNumberSchema;
            var posItemNumberParts = posItemNumber.Split('.');
            int numberOfTierToAUse = posItemNumberParts.Length - 1;
            // Without a schema, or with a schema of total length zero, the dot count alone sets
            // the depth.
            if (itemNumberSchema != default
                && itemNumberSchema.TotalLength > 0)
            {
                var groupLengths = itemNumberSchema.Tiers.TakeWhile(x => x.TierType != ItemNumberSchemaTierType.Index && x.TierType != ItemNumberSchemaTierType.Position);
                if (groupLengths.Count() < numberOfTierToAUse)
                {
                    numberOfTierToAUse = groupLengths.Count();
                }
            }

            ServiceSpecificationGroup foundGroup = null;
            ElementContainerBase lastFoundElement = _project.ServiceSpecifications.First();
            for (int i = 0; i < numberOfTierToAUse; i++)
            {
                var currentItemNumber = string.Join(".", posItemNumberParts.Take(i + 1));
                // Each prefix is searched only inside the container found one level above, so
                // "01.02" is looked for under "01".
                foundGroup = lastFoundElement.GetServiceSpecificationGroupByItemNumber(currentItemNumber);
                if (foundGroup == default)
                {
                    foundGroup = new ServiceSpecificationGroup();
                    foundGroup.ItemNumber.StringRepresentation = currentItemNumber;
                    lastFoundElement.Elements.Add(foundGroup);
                }
                lastFoundElement = foundGroup;
            }
            return foundGroup;
        }

        /// <summary>
        /// Appends three calculation rows in this order: the description text, the formula text
        /// (also placed in Description), and the quantity written into Formula. The quantity uses
        /// the invariant culture, so 12.5 becomes "12.5" whatever the machine culture is.
        /// </summary>
        private static void InsertQuantityTakeoffForPos(Position pos, QuantityTakeoff quantityTakeoff)
        {
            pos.QuantityComponents.Add(new Calculation()
            {
                Description = quantityTakeoff.Description
            });
            pos.QuantityComponents.Add(new Calculation()
            {
                Description = quantityTakeoff.Formula
            });
            pos.QuantityComponents.Add(new Calculation()
            {
                Formula = quantityTakeoff.Quantity.ToString(System.Globalization.CultureInfo.InvariantCulture)
            });
        }

        public ProjectTransformator InsertQuantityTakeoffs(IEnumerable<QuantityTakeoff> quantityTakeoffs)
        {
            // Takeoffs are handled in input order. Each one appends its own three rows, so two
            // takeoffs for the same position both add rows.
            foreach (var quantityTakeoff in quantityTakeoffs)
            {
                var pos = GetOrInsertPos(quantityTakeoff.PosItemNumber);
                InsertQuantityTakeoffForPos(pos, quantityTakeoff);
            }
            return this;
        }

        public ProjectTransformator SetProject(Project project)
        {
            // The transformator keeps the object returned by Copy, cast to Project, instead of the
            // instance that was passed in.
            _project = project.Copy() as Project;
            return this;
        }

        public Project GetTransformedProject()
        {
            return _project;
        }

        public ProjectTransformator SetProjectDescription(string projectDescription)
        {
            _project.ProjectInformation.DescriptionShort = projectDescription;
            return this;
        }

        private PartyInformation GetOrInsertBidder()
        {
            // Bidder data goes only on the first service specification, which is created there on
            // first use.
            var serviceSpecification = _project.ServiceSpecifications.First();
            if (serviceSpecification.Bidder == default)
            {
                serviceSpecification.Bidder = new PartyInformation();
            }
            return serviceSpecification.Bidder;
        }

        public ProjectTransformator SetBidderName(string bidderName)
        {
            GetOrInsertBidder().Name = bidderName;
            return this;
        }

        public ProjectTransformator SetBidderZipCode(string bidderZipCode)
        {
            GetOrInsertBidder().ZipCode = bidderZipCode;
            return this;
        }
    }
}
