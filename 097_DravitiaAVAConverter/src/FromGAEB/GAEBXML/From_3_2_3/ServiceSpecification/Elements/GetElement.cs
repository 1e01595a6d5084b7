/*
 * Converts one deserialized GAEB XML 3.2.3 service-specification element into a list of converter
 * elements by switching on its runtime type. Groups, items, markup items, remarks and order items
 * each become exactly one element from their own reader class. An item list is flattened by
 * calling this method again for each entry with the same arguments, and a performance description
 * yields zero or one element. The finalizer, the id dictionaries and the repetition helper are
 * passed through unchanged, so every reader in one conversion works on the same shared state.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2_3;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_3.ServiceSpecification.Elements
{
    static class GetElement
    {
        /// <summary>
        /// hierarchyLevel and serviceSpecificationGroupTaxRate are handed to the recursive calls as
        /// they are, so entries inside an item list keep the level and tax rate of the list's
        /// caller.
        /// </summary>
        public static List<IElement> Get(object givenElement, Project parentProject, Finalizer givenFinalizer, string givenPrecedingItemNumber, Dravitia.AVA.Contents.ServiceSpecification givenServiceSpecification, IConverterPlugin importPlugin, Dictionary<string, Guid> basePositionIdsByGroupIdentifier, Dictionary<string, Guid> baseGroupIdsByGroupIdentifier, RepetitionPositionHelper repetitionPositionHelper, int hierarchyLevel = 0, decimal? serviceSpecificationGroupTaxRate = null)
        {
            var returnList = new List<IElement>();

            switch (givenElement)
            {
                case tgBoQCtgy givenGroup:
                    returnList.Add(new GetServiceSpecificationGroup(parentProject, givenGroup, givenFinalizer, givenPrecedingItemNumber, givenServiceSpecification, serviceSpecificationGroupTaxRate, baseGroupIdsByGroupIdentifier, hierarchyLevel).Get(importPlugin));
                    return returnList;

                case tgItemlist _:
                    // A null or empty item list returns an empty list rather than throwing.
                    if (((tgItemlist)givenElement).Items != null && ((tgItemlist)givenElement).Items.Count > 0)
                    {
                        // SelectMany keeps source order and flattens nested lists: two items
                        // followed by an item list holding one remark give three elements, in that
                        // order.
                        returnList.AddRange(((tgItemlist)givenElement).Items.SelectMany(currentItem => Get(currentItem, parentProject, givenFinalizer, givenPrecedingItemNumber, givenServiceSpecification, importPlugin, basePositionIdsByGroupIdentifier, baseGroupIdsByGroupIdentifier, repetitionPositionHelper, hierarchyLevel, serviceSpecificationGroupTaxRate)));
                    }
                    return returnList;

                // Only this case hands repetitionPositionHelper to GetPosition.
                case tgItem Item:
                    returnList.Add(new GetPosition(parentProject, (tgItem)givenElement, givenFinalizer, givenPrecedingItemNumber, serviceSpecificationGroupTaxRate, basePositionIdsByGroupIdentifier, repetitionPositionHelper, hierarchyLevel).Get(importPlugin));
                    return returnList;

                case tgMarkupItem Item:
                    returnList.Add(new GetPosition(parentProject, (tgMarkupItem)givenElement, givenFinalizer, givenPrecedingItemNumber, serviceSpecificationGroupTaxRate, basePositionIdsByGroupIdentifier, hierarchyLevel).Get(importPlugin));
                    return returnList;

                // The reader returns null when the description has no label, identifier or block,
                // and then this case returns an empty list.
                case tgPerfDescr Item:
                    var execDescr = new GetExecutionDescription((tgPerfDescr)givenElement).Get(importPlugin);
                    if (execDescr != null)
                    {
                        returnList.Add(execDescr);
                    }
                    return returnList;

                case tgRemark Item:
                    returnList.Add(new GetNoteText((tgRemark)givenElement).Get(importPlugin));
                    return returnList;

                case tgOrderItem Item:
                    returnList.Add(new GetPositionFromOrderItem(parentProject, (tgOrderItem)givenElement).Get(importPlugin));
                    return returnList;

                // Any other type ends up here, and so does a null givenElement, because type
                // patterns never match null.
                default:
                    throw new NotImplementedException("Encountered unknown element.");
            }
        }
    }
}
