/*
 * Updates an already loaded Project from the overview worksheet of an Excel workbook and, when
 * enabled, adds and removes elements so the project matches the sheet. ReadOverviewInformation
 * picks the sheet through the "Config" sheet and stores the tax rate from cell B2. It then walks
 * the rows from row 4, matching each row to an existing element by GUID or item number through
 * ProjectItemAccessor, and writes quantity, price, deduction and tax values onto it. Rows that
 * match nothing can be built as new elements and placed either under the group whose item number
 * prefixes theirs or next to the last handled row. Two fields carry state across rows: the ids
 * seen so far, which decide what RemoveNoLongerPresentElements deletes at the end, and the last
 * handled element, which anchors where unnumbered new elements go.
 */
using ClosedXML.Excel;
using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace Dravitia.AVA.Converter.Excel.Version01.Reader
{
    internal class OverviewSheetReader
    {
        private readonly XLWorkbook _excelDocument;
        private readonly Project _readProject;
        private readonly ProjectItemAccessor _projectAccessor;
        /// <summary>
        /// When false, rows matching no existing element are skipped, a changed row type is not
        /// treated as a replacement, and the final cleanup removes nothing.
        /// </summary>
        private readonly bool _shouldReadNewElements;
        private IXLWorksheet _overviewWorksheet;
        /// <summary>
        /// Holds the ids of elements matched or inserted during the read. Afterwards every element
        /// of the first service specification whose id is missing from this list is removed, so an
        /// element's id must land here for the element to survive.
        /// </summary>
        private readonly List<Guid> _encounteredElementIds = new List<Guid>();
        /// <summary>
        /// The most recently matched or inserted element, used by InsertNewReadElement and
        /// InsertNewNumberedElement as the anchor for where a new element goes; it is null until
        /// the first such row.
        /// </summary>
        private Interfaces.IElement _lastProcessedElement;

        internal OverviewSheetReader(XLWorkbook excelDocument, Project readProject, ProjectItemAccessor projectAccessor, bool shouldReadNewElements)
        {
            _excelDocument = excelDocument ?? throw new ArgumentNullException(nameof(excelDocument));
            _readProject = readProject ?? throw new ArgumentNullException(nameof(readProject));
            _projectAccessor = projectAccessor ?? throw new ArgumentNullException(nameof(projectAccessor));
            _shouldReadNewElements = shouldReadNewElements;
        }

        /// <summary>
        /// The overview sheet name comes from Config cell B4. If no sheet has that name, the first
        /// worksheet is taken instead, unless that sheet is the project info sheet (B5) or the
        /// attachment sheet (B6); in that case the file is rejected with InvalidDataException.
        /// </summary>
        private void SelectOverviewWorksheet()
        {
            var configWorksheet = _excelDocument.Worksheet("Config");
            var overviewWorksheetName = configWorksheet.Cell(4, 2).GetValue<string>();
            if (_excelDocument.Worksheets.All(ws => ws.Name != overviewWorksheetName))
            {
                _overviewWorksheet = _excelDocument.Worksheets.First();

                // If the overview sheet can't be found by its name, the first sheet is used.
                // When that one is known to be one of the other sheets, the file can't be read
                var projectInfoWorksheetName = configWorksheet.Cell(5, 2).GetValue<string>();
                var attachmentWorksheetName = configWorksheet.Cell(6, 2).GetValue<string>();
                if (_overviewWorksheet.Name == projectInfoWorksheetName || _overviewWorksheet.Name == attachmentWorksheetName)
                {
                    throw new InvalidDataException(Resource.Reader_ReadExcel_Missing_Overview_Worksheet_cannot_read_the_file);
                }
            }
            else
            {
                _overviewWorksheet = _excelDocument.Worksheet(overviewWorksheetName);
            }
        }

        /// <summary>
        /// Rows are matched through the accessor's lookups, while new elements and removals act on
        /// ServiceSpecifications[0]. The cancellation token is checked once per row.
        /// </summary>
        internal void ReadOverviewInformation(CancellationToken cancellationToken)
        {
            SelectOverviewWorksheet();

            // A zero from the decimal read may hide a text or formula entry, so the cell's text,
            // or its formula when the text is blank, is evaluated as a Calculation and used when
            // valid; otherwise the rate stays zero.
            var taxRate = _overviewWorksheet.GetCellValueAsDecimal(2, 2, abortIfErrorOrMissing: true);
            if (taxRate == decimal.Zero)
            {
                // Possibly a calculation was entered
                var taxRateValue = _overviewWorksheet.GetCellValueAsString(2, 2);
                if (string.IsNullOrWhiteSpace(taxRateValue))
                {
                    taxRateValue = _overviewWorksheet.GetCellFormula(2, 2);
                }
                var calc = new ServiceSpecificationContents.Calculation { Formula = taxRateValue };
                if (calc.Valid)
                {
                    taxRate = Convert.ToDecimal(calc.Result);
                }
            }
            // Every read in this class targets the first service specification only.
            _readProject.ServiceSpecifications[0].PriceInformation.TaxRate = taxRate;

            // Starts at 3 because the increment at the top of the loop runs first, so the first
            // row read is row 4. The increment comes before any continue, so each pass advances
            // exactly one row.
            var lastPosition = 3;
            var tenEmptySuccessiveRows = 0;
            // Stops after ten successive rows whose type, reference and id are all blank; any
            // other row resets the count. Example: if the last filled row is 20, rows 21 to 30
            // raise the count to 10 and the loop ends after row 30.
            while (tenEmptySuccessiveRows < 10)
            {
                // "emergency exit" in case of infinite loop or endless worksheets
                cancellationToken.ThrowIfCancellationRequested();

                // Skip header
                lastPosition++;

                // Element type
                var readContentType = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.Type);

                // ItemNumber
                var readItemNumber = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.Reference)?.Trim();

                // Quotation Quantity
                var readQuantity = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.Quantity);
                // A blank displayed value falls back to the formula text, which ReadPosition and
                // ReadSubDescription store as a quantity Calculation formula.
                if (string.IsNullOrWhiteSpace(readQuantity))
                {
                    readQuantity = _overviewWorksheet.GetCellFormula(lastPosition, (int)ExcelColumns.Quantity);
                }

                // Price
                var readUnitPrice = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.UnitPrice);
                if (string.IsNullOrWhiteSpace(readUnitPrice))
                {
                    readUnitPrice = _overviewWorksheet.GetCellFormula(lastPosition, (int)ExcelColumns.UnitPrice);
                }
                else if (readUnitPrice == "0" && _overviewWorksheet.Cell(lastPosition, (int)ExcelColumns.UnitPrice).HasFormula)
                {
                    // This is the case when the value is not in the calcChain and can not calculated
                    // In that case, the price is left empty to prevent setting it to 0
                    readUnitPrice = string.Empty;
                }

                // Deduction
                var deductionFactor = _overviewWorksheet.GetCellValueAsDecimal(lastPosition, (int)ExcelColumns.Deduction, abortIfErrorOrMissing: true);
                // Uses the same fallback as the tax rate. A deduction that stays zero is later
                // taken as not given and is not written to any element.
                if (deductionFactor == decimal.Zero)
                {
                    var deductionResult = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.Deduction);
                    if (string.IsNullOrWhiteSpace(deductionResult))
                    {
                        deductionResult = _overviewWorksheet.GetCellFormula(lastPosition, (int)ExcelColumns.Deduction);
                    }
                    var deductionCalc = new ServiceSpecificationContents.Calculation { Formula = deductionResult };
                    if (deductionCalc.Valid)
                    {
                        deductionFactor = Convert.ToDecimal(deductionCalc.Result);
                    }
                }

                // While the result is zero, the VAT column tries three sources in turn: the
                // decimal read, then the cached value scaled by 0.01 (a cached 19 becomes 0.19),
                // then the text or formula evaluated as a Calculation.
                var taxRatePercentage = _overviewWorksheet.GetCellValueAsDecimal(lastPosition, (int)ExcelColumns.Vat, abortIfErrorOrMissing: true);
                if (taxRatePercentage == decimal.Zero)
                {
                    // A cached value that cannot be converted is ignored, leaving the rate at zero
                    // for the text or formula fallback below.
                    try
                    {
                        taxRatePercentage = Convert.ToDecimal(_overviewWorksheet.Cell(lastPosition, (int)ExcelColumns.Vat).CachedValue) * 0.01m;
                    }
                    catch { }
                }

                // Tax percentage might be something like 10.00 %, should be parsed as such
                if (taxRatePercentage == decimal.Zero)
                {
                    var taxRateResult = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.Vat);

                    if (string.IsNullOrWhiteSpace(taxRateResult))
                    {
                        taxRateResult = _overviewWorksheet.GetCellFormula(lastPosition, (int)ExcelColumns.Vat);
                    }

                    var taxRateCalc = new ServiceSpecificationContents.Calculation { Formula = taxRateResult };
                    if (taxRateCalc.Valid)
                    {
                        taxRatePercentage = Convert.ToDecimal(taxRateCalc.Result);
                    }
                }

                // The Id column holds the element GUID. Together with reference and type, it
                // decides whether the row counts as empty; all the column reads above have already
                // run by then even for an empty row.
                var readElementId = _overviewWorksheet.GetCellValueAsString(lastPosition, (int)ExcelColumns.Id);
                if (string.IsNullOrWhiteSpace(readItemNumber) && string.IsNullOrWhiteSpace(readElementId) && string.IsNullOrWhiteSpace(readContentType))
                {
                    tenEmptySuccessiveRows++;
                    continue;
                }

                // Records whether the VAT cell holds anything, so an empty VAT cell never
                // overwrites an element's tax rate with the zero read above.
                var readTaxRateSet = _overviewWorksheet.HasCellValue(lastPosition, (int)ExcelColumns.Vat, false);
                tenEmptySuccessiveRows = 0;

                // An unparsable or blank id becomes Guid.Empty, which makes the lookup below fall
                // through to the item number.
                var isParsable = Guid.TryParse(readElementId, out var guid);
                var readId = isParsable ? guid : Guid.Empty;


                Type existingContentType = null;
                // A GUID match wins over an item number match. With neither, existingContentType
                // stays null and the row is a candidate new element.
                if (readId != Guid.Empty && _projectAccessor.TypesByGuid.ContainsKey(readId))
                {
                    existingContentType = _projectAccessor.TypesByGuid[readId];
                }
                else if (!string.IsNullOrWhiteSpace(readItemNumber)
                        && _projectAccessor.TypesByItemNumber.ContainsKey(readItemNumber))
                {
                    existingContentType = _projectAccessor.TypesByItemNumber[readItemNumber];
                }

                // When elements have the same ID, but the type was changed
                // we simulate the "removal" of the existing element and insert
                // a new one
                if (existingContentType != null && _shouldReadNewElements)
                {
                    var readTypeFromRow = TypeResolver.GetTypeByDiscriminator(readContentType);
                    if (readTypeFromRow != null && readTypeFromRow != existingContentType)
                    {
                        // "Remove" the existing element by pretending it must be new and try to read it as such
                        readItemNumber = readItemNumber.ReplaceNonItemNumberCharactersWithUnderscoreOrZero();
                        // The old element is left in place here. Because its id is not added to
                        // _encounteredElementIds, the cleanup after the loop removes it unless
                        // another row matches it.
                        TryReadLineAsNewElement(lastPosition, readItemNumber, readQuantity, readUnitPrice, deductionFactor, taxRatePercentage, readTaxRateSet);
                        continue;
                    }
                }

                // Unmatched rows become new elements only when new elements are allowed; otherwise
                // they are ignored.
                if (existingContentType == null)
                {
                    if (_shouldReadNewElements)
                    {
                        readItemNumber = readItemNumber.ReplaceNonItemNumberCharactersWithUnderscoreOrZero();
                        TryReadLineAsNewElement(lastPosition, readItemNumber, readQuantity, readUnitPrice, deductionFactor, taxRatePercentage, readTaxRateSet);
                    }
                    continue;
                }

                if (existingContentType == typeof(Position))
                {
                    // Positions are looked up by GUID first, then by the trimmed item number; if
                    // neither finds one, the row is skipped.
                    var pos = _projectAccessor.PositionsByGuid.ContainsKey(readId)
                                    ? _projectAccessor.PositionsByGuid[readId]
                                    : _projectAccessor.PositionsByItemNumber.ContainsKey(readItemNumber)
                                        ? _projectAccessor.PositionsByItemNumber[readItemNumber]
                                        : null;
                    if (pos != null)
                    {
                        // The element is recorded before its values are read, so it survives the
                        // cleanup even when nothing in the row changes it.
                        _encounteredElementIds.Add(pos.Id);
                        _lastProcessedElement = pos;
                        ReadPosition(pos, readQuantity, readUnitPrice, deductionFactor, taxRatePercentage, readTaxRateSet);
                    }
                }
                else if (existingContentType == typeof(ServiceSpecificationGroup))
                {
                    var grp = _projectAccessor.ServiceSpecificationGroupsByGuid.ContainsKey(readId)
                                    ? _projectAccessor.ServiceSpecificationGroupsByGuid[readId]
                                    : _projectAccessor.ServiceSpecificationGroupsByItemNumber.ContainsKey(readItemNumber)
                                        ? _projectAccessor.ServiceSpecificationGroupsByItemNumber[readItemNumber]
                                        : null;
                    if (grp != null)
                    {
                        _encounteredElementIds.Add(grp.Id);
                        _lastProcessedElement = grp;
                        ReadServiceSpecificationGroup(grp, deductionFactor);
                    }
                }
                else if (existingContentType == typeof(SubDescription))
                {
                    // Sub descriptions are matched by GUID only, and only their quantity is read.
                    var subDesc = _projectAccessor.SubDescriptionsByGuid.ContainsKey(readId)
                                    ? _projectAccessor.SubDescriptionsByGuid[readId]
                                    : null;
                    if (subDesc != null)
                    {
                        ReadSubDescription(subDesc, readQuantity);
                    }
                }
                else if (existingContentType == typeof(NoteText))
                {
                    // Note texts and execution descriptions take no values from the overview;
                    // matching them records them as present and makes them the placement anchor.
                    var text = _projectAccessor.NoteTextsByGuid.ContainsKey(readId)
                                ? _projectAccessor.NoteTextsByGuid[readId]
                                : null;
                    if (text != null)
                    {
                        _encounteredElementIds.Add(text.Id);
                        _lastProcessedElement = text;
                    }
                }
                else if (existingContentType == typeof(ExecutionDescription))
                {
                    var execDesc = _projectAccessor.ExecutionDescriptionsByGuid.ContainsKey(readId)
                                ? _projectAccessor.ExecutionDescriptionsByGuid[readId]
                                : null;
                    if (execDesc != null)
                    {
                        _encounteredElementIds.Add(execDesc.Id);
                        _lastProcessedElement = execDesc;
                    }
                }
                else if (existingContentType == typeof(ServiceSpecification))
                {
                    // ServSpec
                    decimal flatTaxValue;
                    // For the service specification row, the total price column is read as a flat
                    // sum. A formula cell yields zero first, a plain cell is converted with
                    // Convert.ToDecimal in the current culture, and a conversion failure falls
                    // back to the decimal read.
                    try
                    {
                        var totalPriceCell = _overviewWorksheet.Cell(lastPosition, (int)ExcelColumns.TotalPrice);
                        if (totalPriceCell.HasFormula)
                        {
                            // Formulas are not taken as a direct value
                            flatTaxValue = 0;
                        }
                        else
                        {
                            // Try parse the value directly from the string
                            flatTaxValue = Convert.ToDecimal(totalPriceCell.GetString());
                        }
                    }
                    catch
                    {
                        flatTaxValue = _overviewWorksheet.GetCellValueAsDecimal(lastPosition, (int)ExcelColumns.TotalPrice, abortIfErrorOrMissing: true);
                    }
                    // If the value is still zero, the formula is evaluated and its result is used
                    // only when its magnitude exceeds 0.01. A formula that evaluates to about zero
                    // therefore leaves the value zero, and no flat sum is set.
                    if (flatTaxValue == decimal.Zero)
                    {
                        var flatTaxResult = _overviewWorksheet.GetCellFormula(lastPosition, (int)ExcelColumns.TotalPrice);
                        if (!string.IsNullOrWhiteSpace(flatTaxResult))
                        {
                            var flatTaxCalc = new Calculation { Formula = flatTaxResult };
                            if (flatTaxCalc.Valid && Math.Abs(flatTaxCalc.Result) > 0.01m)
                            {
                                flatTaxValue = Convert.ToDecimal(flatTaxCalc.Result);
                            }
                        }
                    }
                    ReadServiceSpecification(_readProject.ServiceSpecifications[0], deductionFactor, flatTaxValue);
                }
            }

            // Runs once after all rows, so an element matched on any row is kept regardless of row
            // order.
            RemoveNoLongerPresentElements(_readProject.ServiceSpecifications[0]);
        }

        /// <summary>
        /// Recursively deletes every element, at any depth, whose id was not recorded during the
        /// read; does nothing when new elements are not read.
        /// </summary>
        private void RemoveNoLongerPresentElements(ElementContainerBase container)
        {
            if (!_shouldReadNewElements)
            {
                return;
            }

            // Count is re-read on each pass because removals shrink the list.
            for (int i = 0; i < container.Elements.Count; i++)
            {
                if (!_encounteredElementIds.Contains(container.Elements[i].Id))
                {
                    container.Elements.RemoveAt(i);
                    // Stepping back keeps i on the element before the removed one, so the loop's
                    // increment lands on the element that moved into the freed slot. Example:
                    // removing index 0 makes i equal -1; the continue skips the container check,
                    // which would otherwise read Elements[-1], and the next pass reads index 0
                    // again.
                    i--;

                    if (i == -1)
                    {
                        continue;
                    }
                }

                if (container.Elements[i] is ElementContainerBase elementContainer)
                {
                    RemoveNoLongerPresentElements(elementContainer);
                }
            }
        }

        /// <summary>
        /// A quantity text is appended as a further quantity component rather than replacing
        /// existing ones.
        /// </summary>
        private void ReadPosition(Position position, string readQuantity, string readUnitPrice, decimal readDeduction, decimal readTaxRate, bool hasReadTaxRate)
        {
            if (!string.IsNullOrWhiteSpace(readQuantity))
            {
                var quantity = new ServiceSpecificationContents.Calculation { Formula = readQuantity };
                position.QuantityComponents.Add(quantity);
            }
            if (!string.IsNullOrWhiteSpace(readUnitPrice))
            {
                var unitPrice = new ServiceSpecificationContents.Calculation { Formula = readUnitPrice };
                if (unitPrice.Valid)
                {
                    // diff is the read price minus the current unit price. When the current unit
                    // price is within 0.005 of zero, the read price itself is added; otherwise
                    // only a difference of at least 0.005 is added, written with InvariantCulture.
                    // Example: a current 10.00 and a read 12.50 give a diff of 2.50, so a value
                    // "2.5" is added to the first price component, while a read 10.003 adds
                    // nothing. First() requires at least one price component.
                    var diff = Convert.ToDecimal(unitPrice.Result) - position.UnitPrice;
                    if (Math.Abs(diff - Convert.ToDecimal(unitPrice.Result)) <= 0.005m)
                    {
                        // Placing it into the first price component might be wrong in some scenarios
                        position.PriceComponents.First().Values.Add(unitPrice);
                    }
                    else if (Math.Abs(diff) >= 0.005m)
                    {
                        position.PriceComponents.First().Values.Add(new ServiceSpecificationContents.Calculation
                        {
                            Formula = diff.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        });
                    }
                }
            }
            // Zero means no deduction was read, so a deduction cannot be reset to zero from the
            // sheet.
            if (readDeduction != 0)
            {
                position.DeductionFactor = readDeduction;
            }
            // The tax rate is only overwritten when the VAT cell had content and the value
            // differs.
            if (readTaxRate != position.TaxRate && hasReadTaxRate)
            {
                position.TaxRate = readTaxRate;
            }
        }

        private void ReadServiceSpecification(ServiceSpecification servSpec, decimal readDeduction, decimal readTotalPrice)
        {
            if (readDeduction != 0)
            {
                servSpec.DeductionFactor = readDeduction;
            }
            // FlatSum is set only when the read total differs from the computed TotalPrice by more
            // than 1 % of the read total. Example: a read 1000 against 985 gives 15/1000 = 0.015
            // and sets FlatSum to 1000, while against 995 it gives 0.005 and changes nothing. The
            // zero check runs first, so the division never divides by zero. A negative read total
            // gives a non-positive ratio and never sets the flat sum.
            if (readTotalPrice != 0 && Math.Abs(readTotalPrice - servSpec.TotalPrice) / readTotalPrice > 0.01m)
            {
                servSpec.PriceInformation.FlatSum = readTotalPrice;
            }
        }

        /// <summary>
        /// As with positions, only a non-zero deduction is written.
        /// </summary>
        private void ReadServiceSpecificationGroup(ServiceSpecificationGroup servSpecGroup, decimal readDeduction)
        {
            if (readDeduction != 0)
            {
                servSpecGroup.DeductionFactor = readDeduction;
            }
        }

        /// <summary>
        /// Appends the quantity text as a further quantity component.
        /// </summary>
        private void ReadSubDescription(SubDescription subDescription, string readQuantity)
        {
            if (!string.IsNullOrWhiteSpace(readQuantity))
            {
                var quantity = new ServiceSpecificationContents.Calculation { Formula = readQuantity };
                subDescription.QuantityComponents.Add(quantity);
            }
        }

        /// <summary>
        /// Builds a new element only when TypeResolver maps the Type column to a position, group,
        /// note text or execution description. Any other or unknown type leaves the row unrecorded.
        /// </summary>
        private void TryReadLineAsNewElement(int lineNumber, string itemNumber, string readQuantity, string readUnitPrice, decimal readDeduction, decimal readTaxRate, bool hasReadTaxRate)
        {
            var type = TypeResolver.GetTypeByDiscriminator(_overviewWorksheet.GetCellValueAsString(lineNumber, (int)ExcelColumns.Type));
            if (type is null)
            {
                return;
            }

            var shortText = _overviewWorksheet.GetCellValueAsString(lineNumber, (int)ExcelColumns.ShortText);
            var longText = _overviewWorksheet.GetCellValueAsString(lineNumber, (int)ExcelColumns.LongText);
            if (type == typeof(Position))
            {
                var pos = new Position();
                // Quantity and unit price are taken only when they parse as plain decimals, so
                // formula text is dropped for new positions.
                if (decimal.TryParse(readQuantity, out var quantity))
                {
                    pos.SetQuantity(quantity);
                }
                if (decimal.TryParse(readUnitPrice, out var unitPrice))
                {
                    pos.SetUnitPrice(unitPrice);
                }
                pos.DeductionFactor = readDeduction;
                // The position keeps its default tax rate when the VAT cell was empty or holds the
                // project tax rate.
                if (hasReadTaxRate && readTaxRate != _readProject.ServiceSpecifications[0].ProjectTaxRate)
                {
                    pos.TaxRate = readTaxRate;
                }
                var unitTag = _overviewWorksheet.GetCellValueAsString(lineNumber, (int)ExcelColumns.UnitTag);
                pos.UnitTag = unitTag;
                pos.ShortText = shortText;
                pos.LongText = longText;
                pos.ItemNumber = new ItemNumber(itemNumber);
                InsertNewReadElement(pos);
            }
            else if (type == typeof(ServiceSpecificationGroup))
            {
                var group = new ServiceSpecificationGroup();
                group.DeductionFactor = readDeduction;
                group.ShortText = shortText;
                group.ItemNumber = new ItemNumber(itemNumber);
                InsertNewReadElement(group);
            }
            else if (type == typeof(NoteText))
            {
                var newText = new NoteText();
                newText.ShortText = shortText;
                newText.LongText = longText;
                InsertNewReadElement(newText);
            }
            else if (type == typeof(ExecutionDescription))
            {
                var execDesc = new ExecutionDescription();
                execDesc.Label = shortText;
                InsertNewReadElement(execDesc);
            }
        }

        /// <summary>
        /// Elements with a non-blank item number are sorted in by number. Others are placed
        /// relative to _lastProcessedElement: at the top level when there is none, as its last
        /// child when it is a container, or directly after it inside its container. When that
        /// container cannot be found, the element is not inserted but is still recorded and becomes
        /// the new anchor.
        /// </summary>
        private void InsertNewReadElement(Interfaces.IElement element)
        {
            if (element is Interfaces.INumberedElement numberedElement
                && !string.IsNullOrWhiteSpace(numberedElement.ItemNumber?.StringRepresentation))
            {
                InsertNewNumberedElement(numberedElement);
            }
            else if (_lastProcessedElement == null)
            {
                _readProject.ServiceSpecifications[0].Elements.Add(element);
            }
            else
            {
                if (_lastProcessedElement is ElementContainerBase container)
                {
                    container.Elements.Add(element);
                }
                else
                {
                    var containerOfLastElement = GetContainerForElement(_lastProcessedElement);
                    if (containerOfLastElement != null)
                    {
                        var index = containerOfLastElement.Elements.IndexOf(_lastProcessedElement);
                        containerOfLastElement.Elements.Insert(index + 1, element);
                    }
                }
            }
            _encounteredElementIds.Add(element.Id);
            _lastProcessedElement = element;
        }

        /// <summary>
        /// Picks the group whose item number is the longest prefix of the new one and appends the
        /// element as that group's last child. Example: for "01.02.0010" with groups "01" and
        /// "01.02", both match and "01.02" wins by length. Without a matching group, the element
        /// goes right after the last processed element when that element sits at the top level, and
        /// otherwise at the end of the top level.
        /// </summary>
        private void InsertNewNumberedElement(Interfaces.INumberedElement element)
        {
            // Sort it into the correct place
            var itemNumber = element.ItemNumber.StringRepresentation;

            var insertpoint = _readProject
                                    .ServiceSpecifications[0]
                                    .RecursiveElements()
                                    .OfType<ServiceSpecificationGroup>()
                                    .Where(g => !string.IsNullOrWhiteSpace(g.ItemNumber.StringRepresentation))
                                    .Where(g => itemNumber.StartsWith(g.ItemNumber?.StringRepresentation))
                                    .OrderByDescending(g => g.ItemNumber.StringRepresentation.Length)
                                    .FirstOrDefault();

            if (insertpoint != null)
            {
                if (element is Interfaces.IElement elem)
                {
                    insertpoint.Elements.Add(elem);
                    return;
                }
            }

            if (_readProject.ServiceSpecifications[0].Elements.IndexOf(_lastProcessedElement) > -1)
            {
                var index = _readProject.ServiceSpecifications[0].Elements.IndexOf(_lastProcessedElement) + 1;
                _readProject.ServiceSpecifications[0].Elements.Insert(index, element as Interfaces.IElement);
            }
            else
            {
                _readProject.ServiceSpecifications[0].Elements.Add(element as Interfaces.IElement);
            }
        }

        /// <summary>
        /// Returns the service specification for a top-level element, otherwise the first group
        /// anywhere in the tree that directly holds the element, or null.
        /// </summary>
        private ElementContainerBase GetContainerForElement(Interfaces.IElement element)
        {
            if (!_readProject.ServiceSpecifications[0].Elements.Contains(element))
            {
                return _readProject
                            .ServiceSpecifications[0]
                            .RecursiveElements()
                            .OfType<ServiceSpecificationGroup>()
                            .FirstOrDefault(g => g.Elements.Contains(element));
            }
            return _readProject.ServiceSpecifications[0];
        }
    }
}
