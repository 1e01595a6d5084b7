using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;

namespace Dravitia.AVA.Internal
{
    /// <summary>
    /// Deep copy of a project: information, service specifications, groups, positions, calculations.
    /// </summary>
    internal static class ProjectCopyExtensions
    {
        public static Project CopyProject(this Project project, bool keepId)
        {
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
                var servSpecCopy = new ServiceSpecification
                {
                    ContractIdentifier = serviceSpecification.ContractIdentifier,
                    Origin = serviceSpecification.Origin,
                    Bidder = serviceSpecification.Bidder?.Copy()
                };
                if (keepId)
                {
                    servSpecCopy.Id = serviceSpecification.Id;
                }
                CopyElements(serviceSpecification, servSpecCopy, copy, keepId);
                copy.ServiceSpecifications.Add(servSpecCopy);
            }
            return copy;
        }

        private static void CopyElements(ElementContainerBase source, ElementContainerBase target, Project targetProject, bool keepId)
        {
            var schema = targetProject.ProjectInformation.ItemNumberSchema;
            foreach (var element in source.Elements)
            {
                IElement elementCopy;
                switch (element)
                {
                    case ServiceSpecificationGroup group:
                        var groupCopy = new ServiceSpecificationGroup { ItemNumber = group.ItemNumber.Copy(keepId) };
                        groupCopy.ItemNumber.ItemNumberSchema = schema;
                        CopyElements(group, groupCopy, targetProject, keepId);
                        elementCopy = groupCopy;
                        break;
                    case Position position:
                        var positionCopy = new Position { ItemNumber = position.ItemNumber.Copy(keepId), LongText = position.LongText };
                        positionCopy.ItemNumber.ItemNumberSchema = schema;
                        foreach (var calculation in position.QuantityComponents)
                        {
                            positionCopy.QuantityComponents.Add(calculation.Copy(keepId));
                        }
                        elementCopy = positionCopy;
                        break;
                    default:
                        elementCopy = element;
                        break;
                }
                if (keepId && element is IdElement idElement && elementCopy is IdElement idCopy)
                {
                    idCopy.Id = idElement.Id;
                }
                target.Elements.Add(elementCopy);
            }
        }
    }
}
