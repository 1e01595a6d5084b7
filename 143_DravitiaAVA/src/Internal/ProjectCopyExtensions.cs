/*
 * Builds a new Project from an existing one: it copies the project settings, then walks every
 * service specification and its nested groups depth first to rebuild groups, positions and
 * calculations in their original order. The keepId flag decides at each level whether a copy takes
 * over the source Id or keeps the one it was created with. Catalogues, catalogue references and
 * element kinds other than groups and positions are added as the same instances, so source and
 * copy share them.
 */
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using System.Linq;

namespace Dravitia.AVA.Internal
{
    /// <summary>
    /// Deep copy of a project: information, service specifications, groups, positions, calculations.
    /// </summary>
    internal static class ProjectCopyExtensions
    {
        public static Project CopyProject(this Project project, bool keepId)
        {
            // Project information is copied before any elements, because CopyElements reads the
            // item number schema from the copy's project information.
            var copy = new Project
            {
                PriceAccuracy = project.PriceAccuracy,
                PriceRoundingMode = project.PriceRoundingMode,
                ForceStrictTotals = project.ForceStrictTotals,
                GaebXmlId = project.GaebXmlId,
                ProjectInformation = project.ProjectInformation.Copy()
            };
            if (keepId)
            {
                copy.Id = project.Id;
            }
            foreach (var serviceSpecification in project.ServiceSpecifications)
            {
                // Only HourlyWage, TaxRate and FlatSum go into a fresh PriceInformation; its trade
                // discount collection starts empty.
                var servSpecCopy = new ServiceSpecification
                {
                    ContractIdentifier = serviceSpecification.ContractIdentifier,
                    Origin = serviceSpecification.Origin,
                    Bidder = serviceSpecification.Bidder?.Copy(),
                    Name = serviceSpecification.Name,
                    Description = serviceSpecification.Description,
                    GaebXmlId = serviceSpecification.GaebXmlId,
                    OriginDetail = serviceSpecification.OriginDetail,
                    DeductionFactor = serviceSpecification.DeductionFactor,
                    PriceInformation = new PriceInformation
                    {
                        HourlyWage = serviceSpecification.PriceInformation.HourlyWage,
                        TaxRate = serviceSpecification.PriceInformation.TaxRate,
                        FlatSum = serviceSpecification.PriceInformation.FlatSum
                    }
                };
                if (keepId)
                {
                    servSpecCopy.Id = serviceSpecification.Id;
                }
                // The catalogue objects are added as they are, not copied, so changes to one
                // through either project show in both.
                foreach (var catalogue in serviceSpecification.ProjectCatalogues)
                {
                    servSpecCopy.ProjectCatalogues.Add(catalogue);
                }
                // Recurses through groups; the copied tree is complete before the service
                // specification is added to the new project.
                CopyElements(serviceSpecification, servSpecCopy, copy, keepId);
                copy.ServiceSpecifications.Add(servSpecCopy);
            }
            return copy;
        }

        private static void CopyElements(ElementContainerBase source, ElementContainerBase target, Project targetProject, bool keepId)
        {
            // Read once per container call from the target project, so every copied item number
            // refers to the copy's schema object.
            var schema = targetProject.ProjectInformation.ItemNumberSchema;
            foreach (var element in source.Elements)
            {
                IElement elementCopy;
                switch (element)
                {
                    case ServiceSpecificationGroup group:
                        var groupCopy = new ServiceSpecificationGroup
                        {
                            ItemNumber = group.ItemNumber.Copy(keepId),
                            ShortText = group.ShortText,
                            GaebXmlId = group.GaebXmlId,
                            PriceType = group.PriceType,
                            DeductionFactor = group.DeductionFactor
                        };
                        // Set after the copied item number is in place, so the schema overrides
                        // whatever ItemNumber.Copy carried.
                        groupCopy.ItemNumber.ItemNumberSchema = schema;
                        foreach (var reference in group.CatalogueReferences)
                        {
                            groupCopy.CatalogueReferences.Add(reference);
                        }
                        // Depth-first recursion with the same target project, so nested groups get
                        // the same schema and keepId rule.
                        CopyElements(group, groupCopy, targetProject, keepId);
                        elementCopy = groupCopy;
                        break;
                    case Position position:
                        // Assigning ItemNumber through the Position setter marks the copied item
                        // number as attached to a position.
                        var positionCopy = new Position
                        {
                            ItemNumber = position.ItemNumber.Copy(keepId),
                            ShortText = position.ShortText,
                            GaebXmlId = position.GaebXmlId,
                            AddendumNumber = position.AddendumNumber,
                            RepetitionTo = position.RepetitionTo,
                            LongText = position.LongText,
                            HtmlLongText = position.HtmlLongText,
                            UnitTag = position.UnitTag,
                            PriceType = position.PriceType,
                            UseDifferentTaxRate = position.UseDifferentTaxRate,
                            TaxRate = position.TaxRate,
                            DeductionFactor = position.DeductionFactor,
                            AmountToBeEnteredByBidder = position.AmountToBeEnteredByBidder
                        };
                        // Quantity and UnitPrice are computed properties, and any values set by
                        // hand live in private fields. This internal method carries them over so
                        // the copy reports the same quantity and price.
                        position.CopyPriceStateTo(positionCopy);
                        positionCopy.LabourComponents.Label = position.LabourComponents.Label;
                        positionCopy.LabourComponents.HourlyWage = position.LabourComponents.HourlyWage;
                        foreach (var calculation in position.LabourComponents.Values)
                        {
                            // Calculation.Copy recomputes Result and Valid from the formula, so
                            // the copied labour values are evaluated afresh.
                            positionCopy.LabourComponents.Values.Add(calculation.Copy(keepId));
                        }
                        foreach (var priceComponent in position.PriceComponents)
                        {
                            var priceComponentCopy = new PriceComponent { Label = priceComponent.Label };
                            // Copies each calculation through Calculation.Copy into the new
                            // component's list, keeping the order.
                            priceComponentCopy.Values.AddRange(priceComponent.Values.Select(c => c.Copy(keepId)));
                            positionCopy.PriceComponents.Add(priceComponentCopy);
                        }
                        positionCopy.ItemNumber.ItemNumberSchema = schema;
                        foreach (var calculation in position.QuantityComponents)
                        {
                            // Quantity calculations follow the same Copy rule as the price values,
                            // so the copy sums the same valid results.
                            positionCopy.QuantityComponents.Add(calculation.Copy(keepId));
                        }
                        elementCopy = positionCopy;
                        break;
                    default:
                        // Note texts, execution descriptions and any other element kind are not
                        // copied: the same object goes into both trees.
                        elementCopy = element;
                        break;
                }
                // For groups and positions this transfers the source Id. For shared elements the
                // object is the same, so the assignment changes nothing.
                if (keepId && element is IdElement idElement && elementCopy is IdElement idCopy)
                {
                    idCopy.Id = idElement.Id;
                }
                // Elements are appended in source order, so the copied containers keep the
                // original sequence.
                target.Elements.Add(elementCopy);
            }
        }
    }
}
