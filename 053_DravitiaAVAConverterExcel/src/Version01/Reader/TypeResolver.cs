using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.AVA.Converter.Excel.Version01.Reader
{
    /// <summary>
    /// The Excel converter uses discriminators in the "Type" column
    /// to indentify user-friendly type representations that need to be mapped
    /// to programmatic types
    /// </summary>
    internal static class TypeResolver
    {
        private static readonly IReadOnlyList<string> _positionIdentifiers = new List<string> { "Item", "Position" }.AsReadOnly();
        private static readonly IReadOnlyList<string> _groupIdentifiers = new List<string> { "Group", "Gruppe" }.AsReadOnly();
        private static readonly IReadOnlyList<string> _noteTextIdentifiers = new List<string> { "Note Text", "Hinweistext" }.AsReadOnly();
        private static readonly IReadOnlyList<string> _executionDescriptionIdentifiers = new List<string> { "Execution Description", "Ausführungsbeschreibung" }.AsReadOnly();

        /// <summary>
        /// Returns null for null, empty, whitespace or unrecognised labels, so callers must treat
        /// null as an unknown row type.
        /// </summary>
        public static Type GetTypeByDiscriminator(string discriminator)
        {
            if (string.IsNullOrWhiteSpace(discriminator))
            {
                return null;
            }

            // Surrounding spaces are ignored, so " Gruppe " matches the same as "Gruppe".
            discriminator = discriminator.Trim();

            // Exact matches are tried before the substring fallback, so a label like "Group" is
            // never mistaken for a position.
            if (_positionIdentifiers.Contains(discriminator, StringComparer.InvariantCultureIgnoreCase))
            {
                return typeof(Position);
            }

            if (_groupIdentifiers.Contains(discriminator, StringComparer.InvariantCultureIgnoreCase))
            {
                return typeof(ServiceSpecificationGroup);
            }

            if (_noteTextIdentifiers.Contains(discriminator, StringComparer.InvariantCultureIgnoreCase))
            {
                return typeof(NoteText);
            }

            if (_executionDescriptionIdentifiers.Contains(discriminator, StringComparer.InvariantCultureIgnoreCase))
            {
                return typeof(ExecutionDescription);
            }

            // Positions can have custom names, e.g. "Standard Item"
            // we can check if an identifier for position exists somewhere in the input
            // Searching groups with the approach isn't possible, because they'd detect
            // as positions as they're also items
            if (_positionIdentifiers.Any(pi => discriminator.IndexOf(pi, StringComparison.InvariantCultureIgnoreCase) >= 0))
            {
                return typeof(Position);
            }

            return null;
        }
    }
}
