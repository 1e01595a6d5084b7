using Dravitia.AVA;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Interfaces;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Dravitia.REB.ToAVA
{
    /// <summary>
    /// Converts one REB file into a project; the result is built once and cached per instance.
    /// </summary>
    public class Converter
    {
        public Converter(REBFile rebFile) : this(rebFile, null) { }

        /// <summary>
        /// The optional callback is passed through to the row conversion, receiving each source row
        /// with the calculation built from it.
        /// </summary>
        public Converter(REBFile rebFile, Action<QuantityTakeoffRowBase, Calculation> afterCalculationCreationCallback)
        {
            _rebFile = rebFile ?? throw new ArgumentNullException(nameof(rebFile));
            _afterCalculationCreationCallback = afterCalculationCreationCallback;
        }

        private readonly REBFile _rebFile;
        private readonly List<Position> _readPositions = new List<Position>();
        private readonly HashSet<Calculation> _calculationsToExcludeFromTotal = new HashSet<Calculation>();

        private readonly Action<QuantityTakeoffRowBase, Calculation> _afterCalculationCreationCallback;
        private Project _project;
        private ServiceSpecification _servSpec;

        /// <summary>
        /// Converts the read .reb file to a project object with a customized structure. 
        /// Full access to .reb data is guaranteed, but the generated hierarchy might
        /// be not 100% REB-conform (some structural elements might be missing).
        /// </summary>
        public Project ConvertToAva()
        {
            // Repeated calls return the same project instead of rebuilding it, so later edits to
            // the REB file are not picked up.
            if (_project != null)
            {
                return _project;
            }

            _project = new Project();
            _servSpec = new ServiceSpecification();
            _project.ServiceSpecifications.Add(_servSpec);
            _servSpec.Origin = Origin.Reb;

            // Project data must be read first, because ReadPositions uses the item number schema
            // it sets.
            ReadProjectData();
            ReadPositions();
            GeneratePositionHierarchy();
            // Reference resolution needs the full hierarchy, so it must run after all positions
            // are placed.
            var reference = new REBFormulaReferencesResolver(_project);
            reference.ResolveREBFormulaReferences();
            // Commenting out runs last so resolving references still sees the plain formulas.
            this.CommentOutCalculationsNotUsedForTotal();
            return _project;
        }

        /// <summary>
        /// The first section carrying a value wins for each field; later sections never overwrite
        /// it.
        /// </summary>
        private void ReadProjectData()
        {
            // Copy project name and item number schema, if present
            foreach (var section in _rebFile.CalculationSections)
            {
                // Copy over contract identifier, if present
                if (section.ContractIdentifier != null && _servSpec.ContractIdentifier == null
                    )
                {
                    _servSpec.ContractIdentifier = section.ContractIdentifier;
                }

                // Copy name, if present
                if (section.Title != null
                    && _project.ProjectInformation.Name == null
                    )
                {
                    _project.ProjectInformation.Name = section.Title;
                }

                // Copy schema, if present
                if (section.ItemNumberSchema != null
                    && _project.ProjectInformation.ItemNumberSchema == null
                    )
                {
                    // Copied so the project and the section do not share one schema object.
                    _project.ProjectInformation.ItemNumberSchema = section.ItemNumberSchema.Copy();
                }
            }
        }

        /// <summary>
        /// Read all positions row by row and add them to a flat list of positions
        /// </summary>
        private void ReadPositions()
        {
            // Rows are sorted by page, row and index across all sections before grouping, so each
            // position keeps its rows in file order even if they span sections.
            var rowsByPosition = _rebFile.CalculationSections
                .SelectMany(section => section.Rows)
                .OrderBy(row => row.Address.PageNumber)
                .ThenBy(row => row.Address.RowNumber)
                .ThenBy(row => row.Address.Index)
                .GroupBy(row => row.ItemNumber);

            foreach (var positionRows in rowsByPosition)
            {
                var rowConverter = new REBRowsToPositionConverter
                    (
                        positionRows.ToList(),
                        _project.ProjectInformation.ItemNumberSchema,
                        _calculationsToExcludeFromTotal,
                        _afterCalculationCreationCallback
                    );
                var currentPosition = rowConverter.ConvertRowsToPosition();
                _readPositions.Add(currentPosition);
            }
        }

        /// <summary>
        /// Creates position groups for all positions based on their item numbers.
        /// </summary>
        private void GeneratePositionHierarchy()
        {
            // Sort the positions to have them properly read if no item numbers were in the file
            foreach (var position in _readPositions
                .OrderBy(p => p.ItemNumber.StringRepresentation))
            {
                // Get the elements containing the current item number, and the remaining position identifier
                var itemNumberIdentifiers = position.ItemNumber.Identifiers;
                // No subgroup needed; an index identifier belongs to the position, not to a group
                var groupLevel = itemNumberIdentifiers.Count - (_servSpec.ProjectItemNumberSchema?.Tiers.Any(t => t.TierType == ItemNumberSchemaTierType.Index) == true ? 2 : 1);
                // A single identifier means no group level, so the position goes directly under
                // the service specification.
                if (groupLevel <= 0)
                {
                    _servSpec.Elements.Add(position);
                    continue;
                }

                ElementContainerBase currentElement = _servSpec;
                // Loop to create sub-groups and the new position
                for (int i = 0; i < groupLevel; i++)
                {
                    var currentIdentifier = itemNumberIdentifiers[i];
                    var exElement = currentElement.Elements
                        .OfType<ServiceSpecificationGroup>().FirstOrDefault(pg => pg.ItemNumber.Identifiers.Last() == currentIdentifier);
                    // Create new group
                    if (exElement == null)
                    {
                        exElement = new ServiceSpecificationGroup() { };
                        // Builds the group number from the leading identifiers, e.g. identifiers
                        // 01, 02, 0030 at i = 1 give "01.02".
                        var itemNumberString = itemNumberIdentifiers.Take(i + 1).Aggregate((c, n) => c + "." + n);
                        exElement.ItemNumber = new ItemNumber(_servSpec.ProjectItemNumberSchema, itemNumberString);
                        currentElement.Elements.Add(exElement);
                    }
                    // Select containing element for next loop
                    currentElement = exElement;
                }
                currentElement.Elements.Add(position);
            }
        }

        /// <summary>
        /// Wraps the formula in a block comment so it stays visible but does not count in the
        /// total; each calculation appears once because the set holds no duplicates.
        /// </summary>
        private void CommentOutCalculationsNotUsedForTotal()
        {
            foreach (var calculation in _calculationsToExcludeFromTotal)
            {
                calculation.Formula = "/*" + calculation.Formula + "*/";
            }
        }
    }
}
