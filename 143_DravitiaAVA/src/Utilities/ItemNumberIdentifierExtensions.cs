/*
 * Reads the identifier at one zero-based level of an item number, or returns null when that level
 * is absent. Parsed Identifiers are used first, with the dotted string representation split as a
 * fallback. The element overload hands off to the ItemNumber overload.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.Interfaces;
using System;
using System.Linq;

namespace Dravitia.AVA.Utilities
{
    public static class ItemNumberIdentifierExtensions
    {
        public static string GetItemNumberForLevelOrNull(this INumberedElement numberedElement, int itemNumberLevel)
        {
            if (numberedElement == null)
            {
                throw new ArgumentNullException(nameof(numberedElement));
            }
            // A missing ItemNumber yields null here, whereas the other overload throws on a null
            // ItemNumber.
            return numberedElement.ItemNumber?.GetItemNumberForLevelOrNull(itemNumberLevel);
        }

        public static string GetItemNumberForLevelOrNull(this ItemNumber itemNumber, int itemNumberLevel)
        {
            if (itemNumber == null)
            {
                throw new ArgumentNullException(nameof(itemNumber));
            }
            if (itemNumberLevel < 0)
            {
                throw new ArgumentException($"{nameof(itemNumberLevel)} must be bigger than or equal to zero", nameof(itemNumberLevel));
            }
            // Item number level already parsed and available
            if (itemNumberLevel < itemNumber.Identifiers.Count)
            {
                return itemNumber.Identifiers[itemNumberLevel];
            }

            var numberString = itemNumber.StringRepresentation;
            if (string.IsNullOrWhiteSpace(numberString))
            {
                return null;
            }
            // Blank segments are dropped, so "1..3" splits into "1" and "3", and level 1 then
            // returns "3".
            var itemNumbers = numberString.Split('.').Where(s => !string.IsNullOrWhiteSpace(s)).ToList();
            if (itemNumberLevel < itemNumbers.Count)
            {
                return itemNumbers[itemNumberLevel];
            }
            return null;
        }
    }
}
