using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ServiceSpecification.Elements
{
    /// <summary>
    /// Dispatches one bill-of-quantities element by its runtime type to the matching reader and
    /// collects the resulting model elements.
    /// </summary>
    internal static class GetElement
    {
        /// <summary>
        /// Returns a list because an item list expands into many elements, while every other
        /// element type yields at most one.
        /// </summary>
        public static List<IElement> Get(object givenElement, Project parentProject, ConversionFinalizer.Finalizer givenFinalizer, string givenPrecedingItemNumber, Contents.ServiceSpecification givenServiceSpecification, IConverterPlugin importPlugin, Dictionary<string, Guid> basePositionIdsByGroupIdentifier, Dictionary<string, Guid> baseGroupIdsByGroupIdentifier, RepetitionPositionHelper repetitionPositionHelper, int hierarchyLevel = 0, decimal? serviceSpecificationGroupTaxRate = null)
        {
            var returnGetElements = new List<IElement>();
            if (givenElement is tgBoQCtgy boQCtgy)
            {
                returnGetElements.Add(
                    new GetServiceSpecificationGroup(
                        parentProject,
                        boQCtgy,
                        givenFinalizer,
                        givenPrecedingItemNumber,
                        givenServiceSpecification,
                        serviceSpecificationGroupTaxRate,
                        baseGroupIdsByGroupIdentifier,
                        hierarchyLevel).Get(importPlugin));
            }
            else if (givenElement is tgItemlist itemList)
            {
                // A missing or empty item list adds nothing rather than failing.
                if (itemList.Items != null && itemList.Items.Count > 0)
                {
                    // Item lists are flattened recursively with the same preceding item number,
                    // hierarchy level and tax rate, so their items appear as siblings of the list
                    // itself.
                    returnGetElements.AddRange(itemList
                        .Items
                        .SelectMany(currentItem =>
                        Get(
                            currentItem,
                            parentProject,
                            givenFinalizer,
                            givenPrecedingItemNumber,
                            givenServiceSpecification,
                            importPlugin,
                            basePositionIdsByGroupIdentifier,
                            baseGroupIdsByGroupIdentifier,
                            repetitionPositionHelper,
                            hierarchyLevel,
                            serviceSpecificationGroupTaxRate)));
                }
            }
            else if (givenElement is tgItem item)
            {
                // Plain items share the repetition position helper, which markup items below are
                // not given.
                returnGetElements.Add(
                    new GetPosition(
                        parentProject,
                        item,
                        givenFinalizer,
                        givenPrecedingItemNumber,
                        serviceSpecificationGroupTaxRate,
                        basePositionIdsByGroupIdentifier,
                        repetitionPositionHelper,
                        hierarchyLevel).Get(importPlugin));
            }
            else if (givenElement is tgMarkupItem markupItem)
            {
                returnGetElements.Add(new GetPosition(
                    parentProject,
                    markupItem,
                    givenFinalizer,
                    givenPrecedingItemNumber,
                    serviceSpecificationGroupTaxRate,
                    basePositionIdsByGroupIdentifier,
                    hierarchyLevel).Get(importPlugin));
            }
            else if (givenElement is tgPerfDescr perfDescr)
            {
                // The reader returns null for a description with no label, identifier or text
                // blocks, and such descriptions are dropped here.
                var execDescription = new GetExecutionDescription(perfDescr).Get(importPlugin);
                if (execDescription != null)
                {
                    returnGetElements.Add(execDescription);
                }
            }
            else if (givenElement is tgRemark remark)
            {
                returnGetElements.Add(new GetNoteText(remark).Get(importPlugin));
            }
            else if (givenElement is tgOrderItem orderItem)
            {
                returnGetElements.Add(new GetPositionFromOrderItem(parentProject, orderItem).Get(importPlugin));
            }
            else
            {
                // Any element type not handled above aborts the whole conversion instead of being
                // skipped.
                throw new NotImplementedException("Encountered unknown element.");
            }
            return returnGetElements;
        }
    }
}
