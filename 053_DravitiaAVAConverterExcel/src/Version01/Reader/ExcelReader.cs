using Dravitia.AVA.Abstracts;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Utilities;
using Dravitia.Common;
using ClosedXML.Excel;
using System;
using System.Linq;
using System.Text;
using System.Threading;

namespace Dravitia.AVA.Converter.Excel.Version01.Reader
{
    /// <summary>
    /// Re-imports a workbook written by the exporter. The order of steps matters: the project is
    /// decrypted first, reduced to one specification, cleared of prices, and only then are the
    /// sheets read back into it.
    /// </summary>
    internal class ExcelReader
    {
        private readonly XLWorkbook _excelDocument;
        private readonly Func<string, string> _getDecryptionKeyByTrackingIdentifier;
        private readonly bool _shouldReadNewElements;
        private string _decryptionKey;
        private Project _readProject;
        private ProjectItemAccessor _projectItemAccessor;
        private IXLWorksheet _configWorksheet;
        private readonly CancellationToken _cancellationToken;

        public ExcelReader(XLWorkbook excelDocument, Func<string, string> getDecryptionKeyByTrackingIdentifier, bool shouldReadNewElements, CancellationToken cancellationToken)
        {
            _excelDocument = excelDocument ?? throw new ArgumentNullException(nameof(excelDocument));
            _getDecryptionKeyByTrackingIdentifier = getDecryptionKeyByTrackingIdentifier ?? throw new ArgumentNullException(nameof(getDecryptionKeyByTrackingIdentifier));
            _shouldReadNewElements = shouldReadNewElements;
            _cancellationToken = cancellationToken;
        }

        /// <summary>
        /// Reads an Excel which was exported with the CreateExcel method
        /// </summary>
        /// <returns>The Project object</returns>
        internal Project ReadExcel()
        {
            // Config is required. Its B1 holds the version, B2 the specification index, B5 and B6
            // sheet names, A10 the tracking identifier, and A11 onward the payload.
            _configWorksheet = _excelDocument.Worksheet("Config");

            // To check the validity of our data
            int readVersion = VerifyCorrectExcelConfigurationVersion();

            GetDecryptionKey();

            ReadProject(readVersion);

            _cancellationToken.ThrowIfCancellationRequested();

            RemoveAllButTheGivenServiceSpecification();

            // The accessor is built only after the other specifications have been removed, so
            // item-number lookups only see the kept one.
            _projectItemAccessor = new ProjectItemAccessor(_readProject);

            // Prices and quantities must be cleared before the sheets are read, or the imported
            // values would mix with the exported ones.
            ClearProjectData();

            ReadBidderAndBuyerInformation();

            ReadCalculationSheet();

            _cancellationToken.ThrowIfCancellationRequested();

            ReadOverviewSheet();

            _cancellationToken.ThrowIfCancellationRequested();

            RemoveObsoletePriceComponents();

            // If it's a full import, the project name
            // and some additional items should be available now
            if (_shouldReadNewElements)
            {
                ReadAndUpdateProjectName();

                // It's possible that the imported Excel file doesn't yet have item numbers or quantities
                // In this case, they have to default to some value or calculation can't be achieved
                _readProject.ConstructItemNumberSchemaIfNonePresent();
            }

            return _readProject;
        }

        /// <summary>
        /// Retrieves the document's configuration version and validates it
        /// </summary>
        /// <returns></returns>
        private int VerifyCorrectExcelConfigurationVersion()
        {
            int readVersion = _configWorksheet.GetCellValueAsInt32(1, 2);
            // Only versions 1 and 2 are accepted. Any other value, including an empty cell if it
            // reads as 0, throws.
            if (readVersion != 1 && readVersion != 2)
            {
                throw new NotSupportedException(Resource.Reader_ReadExcel_Encountered_version_cannot_be_deserialized_by_this_method);
            } else
            {
                return readVersion;
            }
        }

        private void GetDecryptionKey()
        {
            string trackingIdentifier = _configWorksheet.GetCellValueAsString(10, 1);
            _decryptionKey = _getDecryptionKeyByTrackingIdentifier(trackingIdentifier);
            // A null key from the callback aborts the import.
            if (_decryptionKey == null)
            {
                throw new ArgumentNullException(nameof(_decryptionKey));
            }
        }

        /// <summary>
        /// Reads the underlying project (everything but Bidder- and BuyerInformation)
        /// </summary>
        private void ReadProject(int readVersion)
        {
            // This "buffers" the whole project information: Minified, compressed and encrypted
            StringBuilder projectInfo = new StringBuilder();

            // The payload is split over consecutive cells in column A starting at row 11. It ends
            // at the first blank cell, and the cells are joined without separators.
            bool lineIsNotEmpty = true;
            int currentLine = 11;
            while (lineIsNotEmpty)
            {
                // very important: This line MUST be set if the row is empty
                string currentCellContent = _configWorksheet.GetCellValueAsString(currentLine++, 1);
                // This method also tests if the row is empty, so it always MUST be executed
                lineIsNotEmpty = !string.IsNullOrWhiteSpace(currentCellContent);
                if (lineIsNotEmpty)
                {
                    projectInfo.Append(currentCellContent);
                }
            }

            // Deserializing the compressed info into the project
            try
            {
                // Only version 2 payloads are supported for decompression
                bool readProjectVersionIsSupported = readVersion == 2;
                _readProject =
                    JsonHandler.GetProjectFromSerializedCompressedAndEncryptedJson(projectInfo.ToString(), _decryptionKey, readProjectVersionIsSupported);
            } catch (FormatException fe)
            {
                throw new FormatException(Resource.Reader_ReadExcel_Cannot_deserialize_GAEB_Project_Excel_File_has_possibly_been_tampered_with_See_the_InnerException_for_details,
                    fe);
            }
        }

        /// <summary>
        /// Removes all services specifications but the one whose index is in the Cell B2
        /// </summary>
        private void RemoveAllButTheGivenServiceSpecification()
        {
            int servSpecIndex = _configWorksheet.GetCellValueAsInt32(2, 2);
            // Config!B2 must be a valid zero-based index into the decrypted specifications.
            if (servSpecIndex < 0 || servSpecIndex >= _readProject.ServiceSpecifications.Count)
            {
                throw new ArgumentOutOfRangeException(nameof(servSpecIndex), Resource.Reader_ReadExcel_Service_Specification_Index_in_the_Excel_Document_is_invalid);
            }

            ServiceSpecification servSpecToConserve = _readProject.ServiceSpecifications[servSpecIndex];

            _readProject.ServiceSpecifications.Clear();
            _readProject.ServiceSpecifications.Add(servSpecToConserve);
        }

        /// <summary>
        /// Triggers read-operations for the Excel sheets containing bidder and buyer information
        /// </summary>
        private void ReadBidderAndBuyerInformation()
        {
            PartyInformationReader partyInformationReader = new PartyInformationReader(_excelDocument);

            _readProject.ServiceSpecifications.First().Bidder =
                partyInformationReader.ReadBidderInformation();

            partyInformationReader.ReadBuyerInformation(_readProject.ProjectInformation);
        }

        /// <summary>
        /// Triggers read-operations for the Excel sheets containing calculation information
        /// </summary>
        private void ReadCalculationSheet()
        {
            CalculationSheetReader calculationSheetReader = new CalculationSheetReader(_excelDocument, _projectItemAccessor);
            calculationSheetReader.ReadCalculationInformation(_cancellationToken);

            // If any labour calculation was read, the hourly wage is set to 1.
            if (_projectItemAccessor.PositionsByGuid.Any(curr => curr.Value.LabourComponents.Values.Any()))
            {
                _readProject.ServiceSpecifications[0].PriceInformation.HourlyWage = 1;
            }
        }

        /// <summary>
        /// Triggers read-operations for the Excel sheets containing information about the overview (all positions)
        /// </summary>
        private void ReadOverviewSheet()
        {
            var overviewSheetReader = new OverviewSheetReader(_excelDocument, _readProject, _projectItemAccessor, _shouldReadNewElements);
            overviewSheetReader.ReadOverviewInformation(_cancellationToken);
        }

        /// <summary>
        /// If no price components have been used, all of them will be removed.
        /// </summary>
        private void RemoveObsoletePriceComponents()
        {
            // If every price component name is blank, the list is emptied. This also undoes the
            // placeholder entry added by ClearProjectData.
            if (_readProject.ProjectInformation.PriceComponents.All(string.IsNullOrWhiteSpace))
            {
                _readProject.ProjectInformation.PriceComponents.Clear();
            }
            else if (_projectItemAccessor.PositionsByGuid.All(position =>
                        position.Value.PriceComponents.All(priceComp =>
                        priceComp.Values.All(value => value.Formula.IsNullOrWhiteSpace()))))
            {
                // When no position uses any price component formula, only the blank names are
                // removed. The index is stepped back after each RemoveAt so the element that moves
                // into that slot is not skipped.
                for (int i = 0; i < _readProject.ProjectInformation.PriceComponents.Count; i++)
                {
                    if (string.IsNullOrWhiteSpace(_readProject.ProjectInformation.PriceComponents[i]))
                    {
                        _readProject.ProjectInformation.PriceComponents.RemoveAt(i);
                        i--;
                    }
                }
            }
        }

        /// <summary>
        /// Removes all data that came with the Excel export, but SHOULD NOT be in the import
        /// </summary>
        private void ClearProjectData()
        {
            // Index 0 is safe here because RemoveAllButTheGivenServiceSpecification leaves exactly
            // one specification.
            _readProject.ServiceSpecifications[0].ClearPricesAndQuantities();

            // Make sure we have at least an empty entry
            if (!_readProject.ProjectInformation.PriceComponents.Any())
            {
                _readProject.ProjectInformation.PriceComponents.Add(string.Empty);
            }

            foreach (ServiceSpecification specification in _readProject.ServiceSpecifications)
            {
                specification.Bidder = null;
            }
        }

        private void ReadAndUpdateProjectName()
        {
            // The sheet named in Config!B5 holds the project name in B2.
            string excelDataWorksheet = _excelDocument.Worksheet("Config").Cell(5, 2).GetValue<string>();
            string projectName = _excelDocument.Worksheet(excelDataWorksheet).GetCellValueAsString(1, 2);
            if (!string.IsNullOrWhiteSpace(projectName))
            {
                _readProject.ProjectInformation.Name = projectName.Sanitize().Trim();
                ServiceSpecification firstServiceSpecification = _readProject.ServiceSpecifications.FirstOrDefault();
                // The name is copied into the specification only when both its name and
                // description are blank. The unsanitized text is used there.
                if (firstServiceSpecification != null && string.IsNullOrWhiteSpace(firstServiceSpecification.Name) && string.IsNullOrWhiteSpace(firstServiceSpecification.Description))
                {
                    firstServiceSpecification.Name = projectName;
                    firstServiceSpecification.Description = projectName;
                }
            }
        }
    }
}
