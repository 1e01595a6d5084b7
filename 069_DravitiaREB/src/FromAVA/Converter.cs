/*
 * Turns an AVA project that holds exactly one service specification into a REBFile with one
 * calculation section, built once and then cached. WriteHeader fills that section from the project
 * information, and then each Position found recursively in the specification is appended by
 * WritePosition. Every quantity component becomes text rows for its description, plus either one
 * takeoff row carrying its result or text rows holding its formula. All rows get addresses from
 * GetNextRowAddress, which shares _lastAddress and the _inNewPosition flag across every position.
 */
using System;
using System.Globalization;
using System.Linq;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Utilities;
using Dravitia.AVA;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;

namespace Dravitia.REB.FromAVA
{
    public class Converter
    {
        private readonly Project _avaProject;
        private REBFile _rebFile;

        public Converter(Project avaProject)
        {
            _avaProject = avaProject ?? throw new ArgumentNullException(nameof(avaProject));
            // Later steps call ServiceSpecifications.First(), so a project with zero or several
            // specifications is rejected here rather than half converted.
            if (_avaProject.ServiceSpecifications.Count != 1)
            {
                throw new ArgumentException("There must be exactly one service specification in the project",
                    nameof(avaProject));
            }
        }

        public REBFile ConvertFromAvaProject()
        {
            // Repeated calls return the same instance, so rows are never appended twice.
            if (_rebFile != null)
            {
                return _rebFile;
            }

            _rebFile = new REBFile();
            // The header must come first because WritePosition always writes into the last
            // calculation section.
            WriteHeader();
            foreach (var position in _avaProject.ServiceSpecifications.First().RecursiveElements().OfType<Position>())
            {
                WritePosition(position);
            }

            return _rebFile;
        }

        private void WriteHeader()
        {
            var currentCalcSection = new CalculationSection();
            // A project without a schema leaves the section schema null.
            currentCalcSection.ItemNumberSchema = _avaProject.ProjectInformation.ItemNumberSchema?.Copy();
            currentCalcSection.Title = _avaProject.ProjectInformation.Name;
            currentCalcSection.ContractIdentifier = _avaProject.ServiceSpecifications.First().ContractIdentifier;
            _rebFile.CalculationSections.Add(currentCalcSection);
        }

        /// <summary>
        /// The address carries over from one position to the next, so rows are numbered through the
        /// whole section.
        /// </summary>
        private RowAddress _lastAddress;
        /// <summary>
        /// This is true only until the first address of a position is taken, so only that row's
        /// GetNewNextHigher call receives true.
        /// </summary>
        private bool _inNewPosition;

        /// <summary>
        /// Writes a position to the .reb file
        /// </summary>
        private void WritePosition(Position position)
        {
            // Marks the next address request as the first row of this position.
            _inNewPosition = true;
            var currentCalcSection = _rebFile.CalculationSections.Last();
            foreach (var calculation in position.QuantityComponents)
            {
                // Descriptions that are null or whitespace produce no text rows.
                if (!string.IsNullOrWhiteSpace(calculation.Description))
                {
                    // Each piece from SplitIntoLenght(56) becomes its own TextRow, all with the
                    // position's item number.
                    var longtextLines = calculation.Description.SplitIntoLenght(56);
                    foreach (var longtextLine in longtextLines)
                    {
                        currentCalcSection.Rows.Add(new TextRow
                        {
                            Address = GetNextRowAddress(),
                            ItemNumber = position.ItemNumber.StringRepresentation,
                            Text = longtextLine
                        });
                    }
                }

                // Only valid components with a formula get a real takeoff row, and it stores the
                // computed result, not the formula text.
                if (calculation.Valid && !string.IsNullOrWhiteSpace(calculation.Formula))
                {
                    // The content is the result in invariant culture followed by "=", so 12.5
                    // gives "12.5=" whatever the current culture's decimal separator.
                    var mainRow = new QuantityTakeoffRow
                    {
                        Address = GetNextRowAddress(),
                        Formula = new FreeFormula
                        {
                            Content = calculation.Result.ToString(CultureInfo.InvariantCulture) + "="
                        },
                        ItemNumber = position.ItemNumber.StringRepresentation,
                        Mark = QuantityTakeoffRowMark.None
                    };
                    // Write short descriptions to the Bvbs explanation.
                    if (calculation.Description != null &&
                        calculation.Description.Length <= 9)
                    {
                        // A description of up to 9 characters is written twice, once as text rows
                        // and once as this explanation, while longer ones appear only as text
                        // rows.
                        mainRow.BvbsExplanation = calculation.Description;
                    }
                    currentCalcSection.Rows.Add(mainRow);
                }
                else if (!string.IsNullOrWhiteSpace(calculation.Formula))
                {
                    // Write the formulas to the .reb
                    var formulaLines = calculation.Formula.SplitIntoLenght(56);
                    // Invalid formulas are kept as plain text rows, split the same way as
                    // descriptions, so their text is not lost.
                    foreach (var formulaLine in formulaLines)
                    {
                        currentCalcSection.Rows.Add(new TextRow
                        {
                            Address = GetNextRowAddress(),
                            ItemNumber = position.ItemNumber.StringRepresentation,
                            Text = formulaLine
                        });
                    }
                }
            }
        }

        private RowAddress GetNextRowAddress()
        {
            // The flag is cleared after one use, so later rows of the same position pass false.
            _lastAddress = _lastAddress.GetNewNextHigher(_inNewPosition);
            _inNewPosition = false;
            return _lastAddress;
        }
    }
}
