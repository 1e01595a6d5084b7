using Dravitia.AVA.Contents;
using Dravitia.AVA.Interfaces;
using System;

namespace Dravitia.AVA.Converter.ToGAEB.GAEBXML
{
    public static class GaebXmlIdExtensions
    {
        /// <summary>
        /// Returns the <see cref="IElement.GaebXmlId"/>, or gets the default ID if the GaebXmlId is empty.
        /// </summary>
        public static string GetGaebXmlId(this IElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException(nameof(element));
            }

            // Whitespace-only IDs count as empty and fall back to the default.
            if (!string.IsNullOrWhiteSpace(element.GaebXmlId))
            {
                return element.GaebXmlId;
            }

            // Default is "ID_" followed by the element's Id, e.g. "ID_42".
            return $"ID_{element.Id}";
        }

        /// <summary>
        /// Returns the <see cref="ServiceSpecification.GaebXmlId"/>, or gets the default ID if the GaebXmlId is empty.
        /// </summary>
        public static string GetGaebXmlId(this ServiceSpecification serviceSpecification)
        {
            if (serviceSpecification == null)
            {
                throw new ArgumentNullException(nameof(serviceSpecification));
            }

            if (!string.IsNullOrWhiteSpace(serviceSpecification.GaebXmlId))
            {
                return serviceSpecification.GaebXmlId;
            }

            // Same fallback rule as for elements, so both kinds of ID share the "ID_" form.
            return $"ID_{serviceSpecification.Id}";
        }
    }
}
