using ClosedXML.Excel;
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using Dravitia.AVA.Converter.Excel.Version01.Reader;
using Dravitia.AVA.IO;

namespace Dravitia.AVA.Converter.Excel
{
    /// <summary>
    /// This class is responsible for converting the Excel. The exact format (versioning) is included in the converter.
    /// This way there's no need for other interactions than reading the stream.
    /// </summary>
    public static class Reader
    {
        /// <summary>
        /// Provides an overload that assumes the Project is not encrypted
        /// </summary>
        /// <param name="excelFileStream">The input stream with the excel data</param>
        /// <param name="shouldReadNewElements">Should new elements be unlocked?</param>
        public static Project ReadStream(Stream excelFileStream, bool shouldReadNewElements = false)
        {
            // Unencrypted projects are read with an empty key whatever tracking identifier the
            // file holds.
            return ReadStream(excelFileStream, (trackingIdentifier) => string.Empty, shouldReadNewElements);
        }

        /// <summary>
        /// Method that extracts information into a project from an Excel document/stream.
        /// </summary>
        /// <param name="excelFileStream">The input stream with the excel data</param>
        /// <param name="cancellationToken">Cancellation token for the operation</param>
        /// <param name="shouldReadNewElements">Should new elements be unlocked?</param>
        public static Project ReadStream(Stream excelFileStream, CancellationToken cancellationToken, bool shouldReadNewElements = false)
        {
            return ReadStream(excelFileStream, (trackingIdentifier) => string.Empty, cancellationToken, shouldReadNewElements);
        }

        /// <summary>
        /// Method that extracts information into a project from an Excel document/stream.
        /// </summary>
        /// <param name="excelFileStream">The input stream with the excel data</param>
        /// <param name="decryptionKey">The key used for the decryption of the Project</param>
        /// <param name="shouldReadNewElements">Should new elements be unlocked?</param>
        public static Project ReadStream(Stream excelFileStream, string decryptionKey, bool shouldReadNewElements = false)
        {
            // A null key is rejected here; an empty key is the convention for an unencrypted
            // project.
            if (decryptionKey == null)
            {
                throw new ArgumentNullException(nameof(decryptionKey));
            }

            return ReadStream(excelFileStream, (trackingIdentifier) => decryptionKey, shouldReadNewElements);
        }

        /// <summary>
        /// Method that extracts information into a project from an Excel document/stream.
        /// </summary>
        /// <param name="excelFileStream">The input stream with the excel data</param>
        /// <param name="decryptionKey">The key used for the decryption of the Project</param>
        /// <param name="cancellationToken">Cancellation token for the operation</param>
        /// <param name="shouldReadNewElements">Should new elements be unlocked?</param>
        public static Project ReadStream(Stream excelFileStream, string decryptionKey, CancellationToken cancellationToken, bool shouldReadNewElements = false)
        {
            if (decryptionKey == null)
            {
                throw new ArgumentNullException(nameof(decryptionKey));
            }

            return ReadStream(excelFileStream, (trackingIdentifier) => decryptionKey, cancellationToken, shouldReadNewElements);
        }

        /// <summary>
        /// Method that extracts information into a project from an Excel document/stream.
        /// </summary>
        /// <param name="excelFileStream">The input stream with the excel data</param>
        /// <param name="getDecryptionKeyByTrackingIdentifier">Function that retrieves the decryption key (if the Excel was exported for iOS, this needs to be implemented. The tracking identifier is provided for the function and retrieved from the project encoded in the Excel file</param>
        /// <param name="shouldReadNewElements">Should new elements be unlocked?</param>
        public static Project ReadStream(Stream excelFileStream,
                Func<string, string> getDecryptionKeyByTrackingIdentifier, bool shouldReadNewElements = false)
        {
            return ReadStream(excelFileStream, getDecryptionKeyByTrackingIdentifier, CancellationToken.None, shouldReadNewElements);
        }

        /// <summary>
        /// Method that extracts information into a project from an Excel document/stream.
        /// </summary>
        /// <param name="excelFileStream">The input stream with the excel data</param>
        /// <param name="getDecryptionKeyByTrackingIdentifier">Function that retrieves the decryption key (if the Excel was exported for iOS, this needs to be implemented. The tracking identifier is provided for the function and retrieved from the project encoded in the Excel file</param>
        /// <param name="cancellationToken">Cancellation token for the operation</param>
        /// <param name="shouldReadNewElements">Should new elements be unlocked?</param>
        public static Project ReadStream(Stream excelFileStream,
                Func<string, string> getDecryptionKeyByTrackingIdentifier, CancellationToken cancellationToken, bool shouldReadNewElements = false)
        {
            if (excelFileStream == null)
            {
                throw new ArgumentNullException(nameof(excelFileStream));
            }

            XLWorkbook workbook;
            try
            {
                // Event tracking is turned off when loading, since the workbook is only read.
                workbook = new XLWorkbook(excelFileStream, XLEventTracking.Disabled);
            }
            catch (XmlException e) when (e.Message.Contains("Unrecognized root element in Core Properties part."))
            {
                // When loading fails with this Core Properties error, it is tried once more on the
                // same stream; a second failure propagates to the caller.
                workbook = new XLWorkbook(excelFileStream, XLEventTracking.Disabled);
            }

            // Sheet names are compared case-sensitively; without a "Config" sheet the format
            // version cannot be found.
            if (workbook.Worksheets.All(ws => ws.Name != "Config"))
            {
                throw new InvalidDataException(Resource.Reader_ReadStream_Missing_Configuration_worksheet_cannot_read_file);
            }

            var worksheet = workbook.Worksheet("Config");
            // The format version is read from cell B1 of "Config"; an unreadable cell gives 0 and
            // ends up in the unknown-version error.
            var version = worksheet.GetCellValueAsInt32(1, 2);
            switch (version)
            {
                case 1:
                // Versions 1 and 2 are both handled by the same reader, which is given the key
                // lookup, flag and cancellation token.
                case 2:
                    return new ExcelReader(workbook, getDecryptionKeyByTrackingIdentifier, shouldReadNewElements, cancellationToken).ReadExcel();
                default:
                    throw new NotSupportedException(Resource.Reader_ReadStream_Unknown_Version_of_Excel_File_cannot_deserialize);
            }
        }
    }
}
