/*
 * Walks elements depth-first and yields each element before the children of any
 * ServiceSpecificationGroupDto among them; other element types are leaves. One set shared across
 * the whole recursion makes each element appear only once, and null entries and a null list are
 * skipped. For [P1, H] with H holding P2, the order is P1, H, P2.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.IO.Dto.Internal
{
    internal static class RecursiveElementsExtensions
    {
        public static IEnumerable<v1.Interfaces.IElementDto> RecursiveElements(this IEnumerable<v1.Interfaces.IElementDto> elements)
        {
            // The set is created once per call, not once per enumeration, so enumerating the same
            // returned sequence again finds everything recorded and yields nothing.
            var encounteredElementIds = new HashSet<v1.Interfaces.IElementDto>();
            return RecursiveElementsInternal(elements, encounteredElementIds);
        }

        private static IEnumerable<v1.Interfaces.IElementDto> RecursiveElementsInternal(this IEnumerable<v1.Interfaces.IElementDto> elements, HashSet<v1.Interfaces.IElementDto> encounteredElements)
        {
            if (elements == null)
            {
                yield break;
            }

            foreach (var element in elements.Where(e => e != null))
            {
                // Recording the element before recursing stops a group that contains itself,
                // directly or deeper down, from being walked again.
                if (!encounteredElements.Contains(element))
                {
                    // Add it as encountered, and return it
                    encounteredElements.Add(element);
                    yield return element;

                    // Recursively call the children
                    var childHost = element as v1.Contents.ServiceSpecificationContents.ServiceSpecificationGroupDto;
                    if (childHost != null && childHost.Elements != null)
                    {
                        foreach (var childElement in RecursiveElementsInternal(childHost.Elements, encounteredElements))
                        {
                            yield return childElement;
                        }
                    }
                }
            }
        }
    }
}
